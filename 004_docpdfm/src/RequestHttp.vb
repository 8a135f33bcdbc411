Imports System.Globalization
Imports System.Net

''' <summary>
''' Consulta del cambio de moneda al servidor de cambio cuya dirección guarda el ini
''' ([DocPdfInternal] UrlCambioMoneda).
''' </summary>
Public Class RequestHttp

    ''' <summary>
    ''' El cambio que responde el servidor (un número con "." decimal), o 0 si la consulta falla.
    ''' </summary>
    Public Shared Function CambioMoneda() As Double
        Try
            Dim url As String = New Utils.IniFile(GlobalesVariables.GIniFile).Read("UrlCambioMoneda", "DocPdfInternal")
            Dim peticion As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)
            peticion.Timeout = 5000
            Using respuesta As WebResponse = peticion.GetResponse(), lector As New IO.StreamReader(respuesta.GetResponseStream())
                Dim cambio As Double = 0
                Double.TryParse(lector.ReadToEnd().Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, cambio)
                Return cambio
            End Using
        Catch ex As Exception
            Return 0
        End Try
    End Function

End Class
