Imports docpdfm
Imports System.Data
Imports System.IO

Namespace Global.QuaneRixCR.CrystalReportsAsistant

    ''' <summary>
    ''' Una fila de una tabla del informe, con sus valores en el orden de las columnas.
    ''' </summary>
    Public Interface IObjectable
        Function ToObjectArray() As Object()
    End Interface

    ''' <summary>
    ''' Los datos de un subinforme: sus tablas, su esquema, sus campos y sus filas. Se localiza en
    ''' el informe por su nombre o, sin nombre, por su posición.
    ''' </summary>
    Public Class InfoSubReport

        Public ReadOnly Tablas As String()
        Public ReadOnly RutaXsd As String
        Public ReadOnly ListaCampos As List(Of Dictionary(Of String, String))
        Public ReadOnly ListaDatos As List(Of IEnumerable(Of IObjectable))
        Public ReadOnly Nombre As String
        Public ReadOnly Indice As Integer

        Public Sub New(ByVal tablas As String(), ByVal rutaXsd As String, ByVal listaCampos As List(Of Dictionary(Of String, String)),
                       ByVal listaDatos As List(Of IEnumerable(Of IObjectable)), ByVal nombre As String, ByVal indice As Integer)
            Me.Tablas = tablas
            Me.RutaXsd = rutaXsd
            Me.ListaCampos = listaCampos
            Me.ListaDatos = listaDatos
            Me.Nombre = nombre
            Me.Indice = indice
        End Sub

        ''' <summary>
        ''' Los campos de la tabla de imágenes del diseño.
        ''' </summary>
        Public Shared Function GeneraListaCamposSubInformeImagenes() As List(Of Dictionary(Of String, String))
            Dim campos As New Dictionary(Of String, String)
            campos.Add("Nombre", "System.String")
            campos.Add("Imagen", "System.Byte[]")
            Return New List(Of Dictionary(Of String, String)) From {campos}
        End Function

    End Class

    ''' <summary>
    ''' Las imágenes del diseño para el subinforme de imágenes.
    ''' </summary>
    Public Class ListaImagenesInforme
        Inherits List(Of IObjectable)

        ''' <summary>
        ''' Escribe el esquema del subinforme (presupuestoimagenes.xsd) en la carpeta del programa.
        ''' </summary>
        Public Shared Sub GeneraXsdParaInforme()
            Dim tabla As New DataTable("ItemsImagenes")
            For Each campo In InfoSubReport.GeneraListaCamposSubInformeImagenes()(0)
                tabla.Columns.Add(campo.Key, Type.GetType(campo.Value))
            Next
            Dim ds As New DataSet
            ds.Tables.Add(tabla)
            ds.WriteXmlSchema(GlobalesVariables.ExecutablePath + "presupuestoimagenes.xsd")
        End Sub

    End Class

    Public Class GeneraImagenes

        Private Class ImagenInforme
            Implements IObjectable

            Public Nombre As String
            Public Imagen As Byte()

            Public Function ToObjectArray() As Object() Implements IObjectable.ToObjectArray
                Return New Object() {Nombre, Imagen}
            End Function
        End Class

        ''' <summary>
        ''' La imagen del diseño que recibe el programa, si existe.
        ''' </summary>
        Public Shared ReadOnly Property ListaImagenes As ListaImagenesInforme
            Get
                Dim lista As New ListaImagenesInforme
                If File.Exists(GlobalesVariables.GImagenFromScene) Then
                    lista.Add(New ImagenInforme With {.Nombre = Path.GetFileName(GlobalesVariables.GImagenFromScene),
                                                      .Imagen = File.ReadAllBytes(GlobalesVariables.GImagenFromScene)})
                End If
                Return lista
            End Get
        End Property

    End Class

End Namespace
