' Holds one line item that ItemDOFromXml fills from an XML item node. It is written out either as
' a row of a MigraDoc table through RowFromItemDO or as a Crystal Reports data row through
' ToObjectArray. Price and width are kept as text alongside numeric quantity and price fields. The
' "pre" mode runs the purchase price through GlobalesVariables.PrecioItemMueble before storing it.
Imports QuaneRixCR.CrystalReportsAsistant

Public Class ItemDO

    Implements IObjectable

    Dim _Referencia As String
    Dim _Codigo As String
    Dim _Descripcion As String
    ''' <summary>
    ''' Precio holds a price as text; RowFromItemDO turns it back into a number with CDbl.
    ''' </summary>
    Dim _Precio As String
    Dim _Ancho As String
    Dim _Cantidad As Double
    Dim _PrecioBruto As Double
    Dim _PrecioNeto As Double
    Dim _Clase As String
    Dim _Posicion As Integer
    Dim _Tipo As String
    Dim _Apertura As String

    Public Property Posicion() As Integer
        Get
            Return _Posicion
        End Get
        Set(ByVal value As Integer)
            _Posicion = value
        End Set
    End Property

    Public Property Apertura() As String
        Get
            Return _Apertura
        End Get
        Set(ByVal value As String)
            _Apertura = value
        End Set
    End Property

    Public Property Tipo() As String
        Get
            Return _Tipo
        End Get
        Set(ByVal value As String)
            _Tipo = value
        End Set
    End Property

    Public Property Clase() As String
        Get
            Return _Clase
        End Get
        Set(ByVal value As String)
            _Clase = value
        End Set
    End Property


    Public Property Referencia() As String
        Get
            Return _Referencia
        End Get
        Set(ByVal value As String)
            _Referencia = value
        End Set
    End Property

    ''' <summary>
    ''' Referencia1 reads and writes the same _Referencia field as Referencia, so setting either one
    ''' changes both.
    ''' </summary>
    Public Property Referencia1() As String
        Get
            Return _Referencia
        End Get
        Set(ByVal value As String)
            _Referencia = value
        End Set
    End Property

    Public Property Codigo() As String
        Get
            Return _Codigo
        End Get
        Set(ByVal value As String)
            _Codigo = value
        End Set
    End Property

    Public Property Descripcion() As String
        Get
            Return _Descripcion
        End Get
        Set(ByVal value As String)
            _Descripcion = value
        End Set
    End Property

    Public Property Precio() As String
        Get
            Return _Precio
        End Get
        Set(ByVal value As String)
            _Precio = value
        End Set
    End Property

    Public Property Ancho() As String
        Get
            Return _Ancho
        End Get
        Set(ByVal value As String)
            _Ancho = value
        End Set
    End Property

    Public Property Cantidad() As Double
        Get
            Return _Cantidad
        End Get
        Set(ByVal value As Double)
            _Cantidad = value
        End Set
    End Property
    Public Property PrecioBruto() As Double
        Get
            Return _PrecioBruto
        End Get
        Set(ByVal value As Double)
            _PrecioBruto = value
        End Set
    End Property

    Public Property PrecioNeto() As Double
        Get
            Return _PrecioNeto
        End Get
        Set(ByVal value As Double)
            _PrecioNeto = value
        End Set
    End Property

    ''' <summary>
    ''' Each Detail child whose Type attribute is one of the four listed values adds a line to
    ''' Descripcion, unless its Code equals codigoFrente. For example, with codigoFrente "A1" and a
    ''' detail whose Code is "B2" and Name is "Roble", Descripcion gets a CRLF then "Color: B2
    ''' Roble".
    ''' </summary>
    Public Sub ItemDOFromXml(ByVal reader As XmlDocumentReader, ByVal subItem As Xml.XPath.XPathNavigator, ByVal codigoFrente As String, ByVal tipo As String)

        Dim detailIterator As Xml.XPath.XPathNodeIterator = subItem.Select("Detail")
        Descripcion = reader.GetValue(subItem, "Description")

        Dim descripcionColor As String = ""
        Dim codigoDetalle As String = ""

        Dim detailNavigator As Xml.XPath.XPathNavigator = Nothing
        While detailIterator.MoveNext
            detailNavigator = detailIterator.Current()
            Dim strType As String = detailNavigator.GetAttribute("Type", "")
            If (strType = "26" Or strType = "10" Or strType = "8" Or strType = "50") Then
                codigoDetalle = reader.GetValue(detailNavigator, "Code")
                descripcionColor = reader.GetValue(detailNavigator, "Name")
                If (codigoFrente.CompareTo(codigoDetalle) <> 0) Then Descripcion &= vbCrLf & "Color: " & codigoDetalle & " " & descripcionColor
            End If
        End While

        Me.Cantidad = reader.GetValueAsDouble(subItem, "Quantity")
        Me.Referencia = subItem.GetAttribute("Reference", "")
        Me.Codigo = subItem.GetAttribute("Code", "")
        ' Tipo copies Codigo, so ToObjectArray puts the code in the Tipo position unless Tipo is
        ' set afterwards.
        Me.Tipo = Me.Codigo

        Me.Ancho = reader.GetValue(subItem, "Dx")

        ' Only an exact "pre" selects the PrecioItemMueble path; any other value stores the raw
        ' PurchasePrice. In both branches the price is read twice, once for the text Precio and
        ' once for the numeric PrecioBruto.
        If (tipo.CompareTo("pre") = 0) Then
            Me.Precio = CStr(GlobalesVariables.PrecioItemMueble(reader.GetValueAsDouble(subItem, "PurchasePrice")))
            Me.PrecioBruto = GlobalesVariables.PrecioItemMueble(reader.GetValueAsDouble(subItem, "PurchasePrice"))
        Else
            Me.Precio = CStr(reader.GetValueAsDouble(subItem, "PurchasePrice"))
            Me.PrecioBruto = reader.GetValueAsDouble(subItem, "PurchasePrice")
        End If
    End Sub

    ''' <summary>
    ''' Writes cells 0 through 8, so the row needs at least nine cells. Cell 0 gets only the shading
    ''' color, and cells 4 and 7 get empty paragraphs. The line total Cantidad * PrecioBruto is
    ''' added to the caller's running total through ByRef. For example, Cantidad 2 and PrecioBruto
    ''' 12.5 show "25.00" in cell 8 and add 25 to the total.
    ''' </summary>
    Public Sub RowFromItemDO(row1 As MigraDocCore.DocumentObjectModel.Tables.Row, color As MigraDocCore.DocumentObjectModel.Color, contador As Integer, ByRef totalExtendedPriceBruto As Double)
        row1.TopPadding = 1.5

        row1.Cells(0).Shading.Color = color
        row1.Cells(0).Format.Alignment = MigraDocCore.DocumentObjectModel.ParagraphAlignment.Left
        row1.Cells(0).AddParagraph()

        row1.Cells(1).Format.Alignment = MigraDocCore.DocumentObjectModel.ParagraphAlignment.Left
        ' CStr of a Double uses the current culture, so the decimal separator follows the machine
        ' settings; the same holds for the "0.00" format in cell 8.
        row1.Cells(1).AddParagraph(CStr(Me.Cantidad))

        row1.Cells(2).Format.Alignment = MigraDocCore.DocumentObjectModel.ParagraphAlignment.Left
        row1.Cells(2).AddParagraph(Me.Referencia)

        row1.Cells(3).Format.Alignment = MigraDocCore.DocumentObjectModel.ParagraphAlignment.Left
        row1.Cells(3).AddParagraph(Me.Codigo)

        row1.Cells(4).Format.Alignment = MigraDocCore.DocumentObjectModel.ParagraphAlignment.Left
        row1.Cells(4).AddParagraph("")

        row1.Cells(5).Format.Alignment = MigraDocCore.DocumentObjectModel.ParagraphAlignment.Left
        row1.Cells(5).AddParagraph(Me.Ancho)

        row1.Cells(6).Format.Alignment = MigraDocCore.DocumentObjectModel.ParagraphAlignment.Left
        row1.Cells(6).AddParagraph(Me.Descripcion)

        row1.Cells(7).Format.Alignment = MigraDocCore.DocumentObjectModel.ParagraphAlignment.Left
        row1.Cells(7).AddParagraph("")

        Dim extendedPriceBruto As Double = Me.Cantidad * Me.PrecioBruto
        Dim extendedPrice As Double = Me.Cantidad * CDbl(Me.Precio)
        totalExtendedPriceBruto = totalExtendedPriceBruto + extendedPriceBruto

        row1.Cells(8).Format.Alignment = MigraDocCore.DocumentObjectModel.ParagraphAlignment.Right
        row1.Cells(8).AddParagraph(extendedPriceBruto.ToString("0.00"))
    End Sub

    ''' <summary>
    ''' The ten values are added to the report table by position, so the field map given to
    ''' CrystalReportHelper must list ten columns with matching types in this same order.
    ''' </summary>
    Public Function ToObjectArray() As Object() Implements QuaneRixCR.CrystalReportsAsistant.IObjectable.ToObjectArray
        Return New Object() {Me.Posicion, Me.Cantidad, Me.Referencia, Me.Tipo, Me.Apertura, Me.Ancho, Me.Descripcion, Me.PrecioBruto, Me.PrecioNeto, Me.Clase}
    End Function
End Class
