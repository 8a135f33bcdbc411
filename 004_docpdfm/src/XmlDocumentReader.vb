Imports System.Globalization
Imports System.Xml
Imports System.Xml.XPath

''' <summary>
''' Lectura por XPath de un fichero XML (la escena o el setup).
''' </summary>
Public Class XmlDocumentReader

    Private _Path As String
    Private _Document As XmlDocument

    Public Sub New(ByVal path As String)
        _Path = path
        CreateDocument()
    End Sub

    Public Function CreateDocument() As XmlDocument
        If _Document Is Nothing Then
            _Document = New XmlDocument()
            _Document.Load(_Path)
        End If
        Return _Document
    End Function

    Public ReadOnly Property Navigator As XPathNavigator
        Get
            Return _Document.CreateNavigator()
        End Get
    End Property

    ''' <summary>
    ''' El primer nodo de la expresión, o Nothing cuando no hay ninguno.
    ''' </summary>
    Public Function SelectItem(ByVal xpath As String) As XPathNavigator
        Return Navigator.SelectSingleNode(xpath)
    End Function

    ''' <summary>
    ''' El texto del nodo en la ruta relativa al navegador; "" si el navegador es Nothing o el nodo
    ''' no existe.
    ''' </summary>
    Public Function GetValue(ByVal nav As XPathNavigator, ByVal path As String) As String
        If nav Is Nothing Then Return ""
        Dim nodo As XPathNavigator = nav.SelectSingleNode(path)
        Return If(nodo Is Nothing, "", nodo.Value)
    End Function

    ''' <summary>
    ''' El valor numérico del nodo, escrito con "." decimal; 0 si falta o no es un número.
    ''' </summary>
    Public Function GetValueAsDouble(ByVal nav As XPathNavigator, ByVal path As String) As Double
        Dim valor As Double = 0
        Double.TryParse(GetValue(nav, path), NumberStyles.Float, CultureInfo.InvariantCulture, valor)
        Return valor
    End Function

End Class
