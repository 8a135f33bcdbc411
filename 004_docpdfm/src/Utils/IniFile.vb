Imports System.IO
Imports QuaneRix.Utilities

Namespace Utils

    ''' <summary>
    ''' Fichero ini del programa: lectura y escritura de claves por sección.
    ''' </summary>
    Public Class IniFile

        Private _Path As String
        Private _Wrapper As Simple3Des

        Public Sub New(ByVal path As String)
            _Path = path
            _Wrapper = New Simple3Des("<PRIVATE_KEY>")
        End Sub

        ''' <summary>
        ''' El cifrado de los valores protegidos del fichero (la contraseña).
        ''' </summary>
        Public ReadOnly Property Wrapper As Object
            Get
                Return _Wrapper
            End Get
        End Property

        ''' <summary>
        ''' Valor de la clave en la sección; "" cuando el fichero, la sección o la clave no existen.
        ''' </summary>
        Public Function Read(ByVal key As String, ByVal section As String) As String
            If Not File.Exists(_Path) Then Return ""
            Dim datos As New IniData(_Path)
            Dim seccion As Section = datos(section)
            Dim kv As KeyValue = If(seccion Is Nothing, Nothing, seccion.KeyValues.FirstOrDefault(Function(x) x.Key = key))
            ' El valor es todo lo que sigue al primer "=" (un valor cifrado puede terminar en "=").
            Return If(kv Is Nothing, "", kv.KeyValueProp.Substring(kv.KeyValueProp.IndexOf("=") + 1))
        End Function

        ''' <summary>
        ''' Escribe la clave, creando el fichero y la sección si no existen.
        ''' </summary>
        Public Sub Write(ByVal key As String, ByVal value As String, ByVal section As String)
            If Not File.Exists(_Path) Then File.WriteAllText(_Path, "")
            Dim datos As New IniData(_Path)
            Dim seccion As Section = datos(section)
            If seccion Is Nothing Then
                seccion = New Section(section)
                datos.Add(seccion)
            End If
            If seccion.KeyValues.Any(Function(kv) kv.Key = key) Then
                seccion(key) = value
            Else
                seccion.AddKeyValue(key + "=" + value)
            End If
            datos.WriteFile()
        End Sub

    End Class

End Namespace
