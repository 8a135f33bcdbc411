Imports docpdfm
Imports MigraDocCore.DocumentObjectModel
Imports MigraDocCore.DocumentObjectModel.Tables

''' <summary>
''' The tests share GlobalesVariables and the program folder, which is why the assembly turns off
''' parallel runs; each test resets them through PreparaIni and a fresh scene.
''' </summary>
Public Class DocumentosTests

    Private Shared Function Genera(ByVal frm As frmMain, ByVal boton As String, ByVal fichero As String) As List(Of String)
        ' Dialogos starts its timer before the click, so message boxes opened while the document
        ' is built are answered from the message loop instead of blocking the test; disposing it
        ' stops the timer before the PDF is read.
        Using dialogos As New Dialogos()
            frm.Show()
            Ctrl(Of Button)(frm, boton).PerformClick()
            ' Abrir el PDF falla aquí (no hay escritorio) y el programa lo avisa.
            Assert.Single(dialogos.Mensajes)
        End Using
        ' The button writes its PDF under Orders in the program folder, named from a prefix and
        ' the scene's reference, here García; cocina.
        Return Informe.Lineas(GlobalesVariables.ExecutablePath + "Orders" + Path.DirectorySeparatorChar + fichero)
    End Function

    <Fact>
    Public Sub GeneraElPresupuestoAPrecioDeVenta()
        PreparaIni()
        PreparaEscena()
        Using frm As New frmMain()
            Dim lineas = Genera(frm, "btnGenerarPresupuesto", "Pre_García; cocina.pdf")
            Dim items = Filas(lineas, "ItemsPresupuesto")
            ' Filas splits each row on " | "; index 2 is the code, 7 holds furniture amounts and 8
            ' accessory and appliance ones, and 391.3 is 2 × 195.65.
            Assert.Equal({"1", "2", "B60", "10", "I", "600", "Bajo 60 una puerta / Color: F01 Blanco", "391.3", "0", "0M"}, items(0))
            Assert.Equal({"CAJ1", "11", "15.6"}, {items(1)(2), items(1)(3), items(1)(7)})
            Assert.Equal({"CUB2", "0", "42", "2A"}, {items(3)(2), items(3)(7), items(3)(8), items(3)(9)})
            Assert.Equal({"HORNO1", "440", "1E"}, {items(4)(2), items(4)(8), items(4)(9)})
            Assert.Equal("PRESUPUESTO", Parametro(lineas, "Titulo"))
            Assert.Equal("Alba", Parametro(lineas, "Programa"))
            Assert.Equal("2", Parametro(lineas, "Grupo"))
            Assert.Equal("Barra inox", Parametro(lineas, "Perforacion"))
            Assert.Equal("Cocinas Centro", Parametro(lineas, "NombreTienda"))
            Assert.Equal("García; cocina", Parametro(lineas, "Referencia1"))
            Assert.Equal("21", Parametro(lineas, "IVAGenerico"))
            Assert.Equal("300", Parametro(lineas, "GastosInstalacion"))
            Assert.Equal("False", Parametro(lineas, "AplicarDescuentoModelos"))
            Assert.Equal("0", Parametro(lineas, "Volumen"))
            ' The image row comes from ListaImagenes reading GImagenFromScene, design.png as set
            ' by PreparaEscena; the byte column prints as its type name.
            Assert.Equal({"design.png", "System.Byte[]"}, Filas(lineas, "ItemsImagenes").Single())
        End Using
    End Sub

    <Fact>
    Public Sub SinImagenDelDisenoSeHacenElPresupuestoYElPedido()
        PreparaIni()
        PreparaEscena()
        ' No design image exists at this path, so ListaImagenes adds no row, and both documents
        ' must still be produced.
        GlobalesVariables.GImagenFromScene = ""
        Dim pedidos As String = GlobalesVariables.ExecutablePath + "Orders" + Path.DirectorySeparatorChar
        ' Earlier PDFs are deleted first so that the files read back were written by this run.
        For Each fichero In {"Pre_García; cocina.pdf", "Ped_García; cocina.pdf"}
            File.Delete(pedidos + fichero)
        Next
        Using frm As New frmMain()
            Assert.Equal("PRESUPUESTO", Parametro(Genera(frm, "btnGenerarPresupuesto", "Pre_García; cocina.pdf"), "Titulo"))
            Assert.Equal("PEDIDO", Parametro(Genera(frm, "btnGenerarPedido", "Ped_García; cocina.pdf"), "Titulo"))
        End Using
    End Sub

    Private Shared Function DesdeElHost(ByVal unidad As String) As KD.SDK.Appli
        Dim appli As New KD.SDK.Appli()
        ' The scene is loaded into the host object, its unit changed, then exported over the same
        ' path, so frmMain reads the host's version of the scene.
        appli.Scene.FileImportXML(PreparaEscena())
        appli.Scene.Unit = unidad
        appli.Scene.FileExportXML(GlobalesVariables.GxmlFromScene, True)
        Return appli
    End Function

    <Fact>
    Public Sub GeneraElPedidoDesdeElHostAPrecioDeCompra()
        PreparaIni()
        Using frm As New frmMain(DesdeElHost("mm"))
            Dim lineas = Genera(frm, "btnGenerarPedido", "Ped_García; cocina.pdf")
            Dim items = Filas(lineas, "ItemsPresupuesto")
            ' Purchase prices; the sale prices of the first test are these with margins of 30, 20
            ' and 10 %: 301·1.3 = 391.3, 12·1.3 = 15.6, 35·1.2 = 42, 400·1.1 = 440.
            Assert.Equal({"B60", "301", "0"}, {items(0)(2), items(0)(7), items(0)(8)})
            Assert.Equal({"CAJ1", "12"}, {items(1)(2), items(1)(7)})
            Assert.Equal({"CUB2", "35"}, {items(3)(2), items(3)(8)})
            Assert.EndsWith("Color: G1 Gris", items(3)(6))
            Assert.Equal({"HORNO1", "400"}, {items(4)(2), items(4)(8)})
            Assert.Equal("PEDIDO", Parametro(lineas, "Titulo"))
            ' (600·560·720·2 + 400·330·700 + 595·550·595) mm³ in m³, plus the 10 % increment.
            Assert.Equal(0.770953750 * 1.1, Double.Parse(Parametro(lineas, "Volumen"), Globalization.CultureInfo.InvariantCulture), 9)
        End Using
    End Sub

    <Fact>
    Public Sub ElVolumenEnCentimetrosSeDivideEntreUnMillon()
        PreparaIni()
        Using frm As New frmMain(DesdeElHost("cm"))
            Dim lineas = Genera(frm, "btnGenerarPedido", "Ped_García; cocina.pdf")
            ' The same dimension numbers read as centimetres: cm³ to m³ divides by 10⁶ instead of
            ' 10⁹, so the volume is 1000 times the millimetre one.
            Assert.Equal(770.95375 * 1.1, Double.Parse(Parametro(lineas, "Volumen"), Globalization.CultureInfo.InvariantCulture), 6)
        End Using
    End Sub

    <Fact>
    Public Sub SoloEntranLosArticulosDelProveedorDelPrimerMueble()
        PreparaIni()
        ' Moves the 595-wide article, HORNO1 in the earlier results, to supplier S2, so only
        ' articles of the first furniture item's supplier S1 remain.
        PreparaEscena(Function(x) x.Replace("<SupplierId>S1</SupplierId>" + vbLf + "          <Quantity>1</Quantity>" + vbLf + "          <Dx>595</Dx>",
                                            "<SupplierId>S2</SupplierId>" + vbLf + "          <Quantity>1</Quantity>" + vbLf + "          <Dx>595</Dx>"))
        ' IsModelForDiscount trims each entry and ignores case; with this list
        ' AplicarDescuentoModelos comes out True, against False with the default ini.
        Call New Utils.IniFile(GlobalesVariables.GIniFile).Write("ModelosDescuento", "Otro; alba", "DocPdfMexConfig")
        Using frm As New frmMain()
            Dim lineas = Genera(frm, "btnGenerarPresupuesto", "Pre_García; cocina.pdf")
            Assert.Equal({"B60", "CAJ1", "A40", "CUB2"}, Filas(lineas, "ItemsPresupuesto").Select(Function(f) f(2)))
            Assert.Equal("True", Parametro(lineas, "AplicarDescuentoModelos"))
        End Using
    End Sub

    Private Shared Function Texto(ByVal celda As Cell) As String
        ' Joins only the plain Text elements of the cell's paragraphs, so a total reads as e.g.
        ' "247.00 €" and an empty cell gives "".
        Return String.Join("", celda.Elements.OfType(Of Paragraph).SelectMany(Function(p) p.Elements.OfType(Of Text)).Select(Function(t) t.Content))
    End Function

    <Fact>
    Public Sub TotalesConIvaInstalacionYTransporte()
        PreparaIni()
        PreparaEscena()
        ' Presupuesto reads these globals directly and no frmMain is created here, so they are set
        ' by hand after PreparaIni.
        GlobalesVariables.GMargenMuebles = 30 : GlobalesVariables.GMargenAccesorios = 20 : GlobalesVariables.GMargenElectro = 10
        GlobalesVariables.GIVA = 21 : GlobalesVariables.GInstalacion = 300 : GlobalesVariables.GTransporte = 50
        Dim documento As Document = New Presupuesto(GlobalesVariables.GxmlFromScene, "PRESUPUESTO", Nothing).CreateDocument()
        ' The client's name is the first text of the second text frame in the first section.
        Dim cliente = documento.Sections(0).Elements.OfType(Of Shapes.TextFrame)()(1).Elements.OfType(Of Paragraph).First()
        Assert.Equal("García López Ana", cliente.Elements.OfType(Of Text).First().Content)
        Dim tablas = documento.Sections(1).Elements.OfType(Of Table).ToList()
        ' Each row becomes label|column 8|column 9: furniture totals sit in column 8 and
        ' complements in column 9.
        Dim secciones = tablas(1).Rows.Cast(Of Row).Select(Function(r) Texto(r.Cells(0)) + "|" + Texto(r.Cells(8)) + "|" + Texto(r.Cells(9))).ToList()
        ' Muebles a precio de venta: 2 · 195.65, su subartículo 15.6 y 1 · (-159.9); accesorios 42 y electro 440.
        Assert.Contains("Total|247.00 €|", secciones)
        Assert.Contains("Total||42.00 €", secciones)
        Assert.Contains("Total||440.00 €", secciones)
        Dim totales = tablas(2).Rows.Cast(Of Row).Select(Function(r) Texto(r.Cells(0)) + "|" + Texto(r.Cells(8)) + "|" + Texto(r.Cells(9))).ToList()
        ' Worked totals: 247·0.21 = 51.87 and 482·0.21 = 101.22; 247 + 51.87 + 482 + 101.22 =
        ' 882.09; installation 300 and transport 50 carry 63 and 10.50 of VAT, and 882.09 + 300 +
        ' 63 + 50 + 10.50 = 1305.59.
        Assert.Contains("Subtotal|247.00 €|482.00 €", totales)
        Assert.Contains("IVA (21%)|51.87 €|101.22 €", totales)
        Assert.Contains("TOTAL MOBILIARIO||882.09 €", totales)
        Assert.Contains("IVA complementos (21%)|63.00 €|10.50 €", totales)
        Assert.Contains("TOTAL PRESUPUESTO||1305.59 €", totales)
    End Sub

End Class
