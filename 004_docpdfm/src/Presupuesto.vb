' Builds a quote or order PDF for a kitchen scene with MigraDoc and, in the same pass, prepares a
' Crystal Reports helper that receives the same line items and header values. CreateDocument is
' the entry point: it defines styles, has CreatePage lay out two sections with empty frames and
' tables, then has FillContent read the scene XML and the setup XML, fill those frames and tables,
' compute totals and build the report helper. AddParametrosHelper runs at the end of FillContent
' and hands every header, address, tax and volume value to that helper. InformeCrystal only does
' something after CreateDocument has run, because the helper is created there. Several values are
' shared through GlobalesVariables, such as the scene reference, the supplier filter, the VAT rate
' and the installation and transport amounts.
Imports MigraDocCore.DocumentObjectModel
Imports MigraDocCore.Rendering
Imports MigraDocCore.DocumentObjectModel.Tables
Imports QuaneRixCR.CrystalReportsAsistant
Imports System.Xml
Imports System.Xml.XPath
Public Class Presupuesto

	''' <summary>
	''' Fixed RGB colours: TableBorder draws the borders of the item and totals tables, TableBlue
	''' shades their heading rows, and TableGray shades the position cell of every item row.
	''' </summary>
	Private Shared ReadOnly TableBorder As Color = New Color(81, 125, 192)
	Private Shared ReadOnly TableBlue As Color = New Color(210, 210, 210)
	Private Shared ReadOnly TableGray As Color = New Color(242, 242, 242)
	Private Shared ReadOnly TotalColor As Color = New Color(26, 42, 109)

	''' <summary>
	''' Replaced by a new Document on each CreateDocument call; DefineStyles, CreatePage and
	''' FillContent all write into the instance held here.
	''' </summary>
	Private _PdfDocument As Document

	''' <summary>
	''' Frames that CreatePage positions and FillContent fills: the header frame takes the scene
	''' reference, and the two address frames take the store and the customer.
	''' </summary>
	Private _HeaderFrame As Shapes.TextFrame
	Private _AddressFrame As Shapes.TextFrame
	Private _AddressClientFrame As Shapes.TextFrame
	''' <summary>
	''' The three tables are created with columns and heading rows in CreatePage. FillContent then
	''' adds rows: finishes go to _TableAcabadosGenerales, furniture, accessory and appliance lines
	''' to _Table, and the summary rows to _TableTotal.
	''' </summary>
	Private _Table As Table
	Private _TableAcabadosGenerales As Table
	Private _TableTotal As Table
	Private _Navigator As XPathNavigator
	Private _XmlDocument As XmlDocumentReader
	''' <summary>
	''' Path of the scene XML file; QuaneRix.Scene and XmlDocumentReader both open it in
	''' FillContent.
	''' </summary>
	Private _Path As String
	''' <summary>
	''' Document type. The exact value "PRESUPUESTO" selects sale prices and the "Pre_" file prefix;
	''' any other value keeps purchase prices and gives the "Ped_" prefix; only "PEDIDO" turns on
	''' the ImprimirVistas report parameter.
	''' </summary>
	Private _TipoPrePed As String
	''' <summary>
	''' Stays Nothing until FillContent builds it, which is why InformeCrystal calls it with the
	''' null-conditional operator.
	''' </summary>
	Private _CrystalReportHelper As CrystalReportHelper
	''' <summary>
	''' Optional application object; when it is Nothing, AddParametrosHelper sets the reported
	''' volume to 0.
	''' </summary>
	Private _Appli As KD.SDK.Appli
	''' <summary>
	''' Raw sum of furniture and appliance volumes from the scene. AddParametrosHelper later
	''' rescales it and applies the percentage increment before reporting it.
	''' </summary>
	Private _Volumen As Double

	''' <summary>
	''' The comparison is exact and case-sensitive, so "presupuesto" in lower case is treated as an
	''' order.
	''' </summary>
	Private ReadOnly Property _EsPresupuesto As Boolean
		Get
			Return _TipoPrePed = "PRESUPUESTO"
		End Get
	End Property

	''' <summary>
	''' Only stores its arguments; no file is opened until CreateDocument runs.
	''' </summary>
	Public Sub New(ByVal path As String, Optional ByVal tipo As String = "PRESUPUESTO", Optional ByVal appli As KD.SDK.Appli = Nothing)
		Me._Path = path
		Me._TipoPrePed = tipo
		Me._Appli = appli
	End Sub

	''' <summary>
	''' The order of the three calls matters. The styles must exist before CreatePage assigns
	''' "Table" and "Reference" to paragraphs and tables, and the frames and tables must exist
	''' before FillContent writes into them. Exceptions from FillContent, including the report
	''' helper setup, reach the caller unchanged.
	''' </summary>
	Public Function CreateDocument() As Document
		' Las imágenes del documento (logo y diseño) se leen con ImageSharp.
		If ImageSource.ImageSourceImpl Is Nothing Then ImageSource.ImageSourceImpl = New PdfSharpCore.Utils.ImageSharpImageSource(Of SixLabors.ImageSharp.PixelFormats.Rgba32)()
		' Create a new MigraDoc document
		Me._PdfDocument = New Document()
		' PDF metadata is the same for quotes and orders; only the report title and the file
		' prefix differ.
		Me._PdfDocument.Info.Title = "Presupuesto"
		Me._PdfDocument.Info.Subject = "Presupuesto"
		Me._PdfDocument.Info.Author = "KD"

		Me.DefineStyles()

		Me.CreatePage()

		Me.FillContent()

		Return Me._PdfDocument
	End Function


	''' <summary>
	''' Runs the report helper built by the most recent FillContent; before CreateDocument has run,
	''' the helper is Nothing and nothing happens.
	''' </summary>
	Public Sub InformeCrystal()
		Me._CrystalReportHelper?.LoadReportFromDataTableWithSubReports(True)
	End Sub

	''' <summary>
	''' Adjusts the built-in Normal, Header and Footer styles and adds the Table and Reference
	''' styles that CreatePage assigns by name.
	''' </summary>
	Private Sub DefineStyles()
		' Get the predefined style Normal.
		Dim style As Style = Me._PdfDocument.Styles("Normal")
		' Because all styles are derived from Normal, the next line changes the 
		' font of the whole document. Or, more exactly, it changes the font of
		' all styles and paragraphs that do not redefine the font.
		style.Font.Name = "Verdana"

		' Right-aligned tab at 16 cm for paragraphs that use the Header style.
		style = Me._PdfDocument.Styles("Header")
		style.ParagraphFormat.AddTabStop("16cm", TabAlignment.Right)

		' Centred tab at 8 cm for paragraphs that use the Footer style.
		style = Me._PdfDocument.Styles("Footer")
		style.ParagraphFormat.AddTabStop("8cm", TabAlignment.Center)

		' Create a new style called Table based on style Normal
		style = Me._PdfDocument.Styles.AddStyle("Table", "Normal")
		style.Font.Name = "Verdana"
		' The second assignment is the one that takes effect, so the Table style ends up Times New
		' Roman at 8 pt; every table in the document uses this style.
		style.Font.Name = "Times New Roman"
		style.Font.Size = 8

		' Create a new style called Reference based on style Normal
		style = Me._PdfDocument.Styles.AddStyle("Reference", "Normal")
		' The 16 cm right tab is what the two AddTab calls in the "PRESUPUESTO" heading paragraph
		' use to push the date field toward the right.
		style.ParagraphFormat.SpaceBefore = "5mm"
		style.ParagraphFormat.SpaceAfter = "5mm"
		style.ParagraphFormat.TabStops.AddTabStop("16cm", TabAlignment.Right)
	End Sub

	''' <summary>
	''' Lays out two sections. The first holds the header logo and frame, the page-number footer,
	''' the store and customer frames, the "DISEÑO" heading and the scene image. The second holds
	''' the "PRESUPUESTO" heading with the date, the finishes table, the item table and the totals
	''' table. The tables leave here with only their columns and heading rows.
	''' </summary>
	Private Sub CreatePage()
		' Each MigraDoc document needs at least one section.
		Dim section As Section = Me._PdfDocument.AddSection()

		' The logo and the header frame are added to the primary header of the first section.
		Dim headerPrimary As HeaderFooter = section.Headers.Primary
		' A missing image leaves its place empty and does not stop the document.
		If System.IO.File.Exists(GlobalesVariables.GImagenLogo) Then
			' The logo is 1.5 cm high with its width following the aspect ratio. It is anchored to
			' the top right of the margin area, and its Through wrap lets text flow over it.
			Dim image As Shapes.Image = headerPrimary.AddImage(ImageSource.FromFile(GlobalesVariables.GImagenLogo))
			image.Height = "1.5cm"
			image.LockAspectRatio = True
			image.RelativeVertical = Shapes.RelativeVertical.Line
			image.RelativeHorizontal = Shapes.RelativeHorizontal.Margin
			image.Top = Shapes.ShapePosition.Top
			image.Left = Shapes.ShapePosition.Right
			image.WrapFormat.Style = Shapes.WrapStyle.Through
		End If

		' These margins are set on the first section's PageSetup; the 1 cm side margins leave the
		' width used by the 18 cm scene image and the roughly 19 cm tables.
		section.PageSetup.TopMargin = New Unit(3, UnitType.Centimeter)
		section.PageSetup.LeftMargin = New Unit(1, UnitType.Centimeter)
		section.PageSetup.RightMargin = New Unit(1, UnitType.Centimeter)
		section.PageSetup.BottomMargin = New Unit(2, UnitType.Centimeter)

		' The 7 x 3.5 cm frame sits at the top left of the header, opposite the logo; FillContent
		' writes "Referencia: ..." into it.
		Me._HeaderFrame = headerPrimary.AddTextFrame
		Me._HeaderFrame.Height = "3.5cm"
		Me._HeaderFrame.Width = "7cm"
		Me._HeaderFrame.Top = Shapes.ShapePosition.Top
		Me._HeaderFrame.Left = Shapes.ShapePosition.Left

		' Footer reading "Página N de M", built from the current-page and total-pages fields, so
		' the numbers are filled in at render time.
		Dim paragraph As Paragraph = section.Footers.Primary.AddParagraph()
		paragraph.AddText("Página ")
		paragraph.AddPageField()
		paragraph.AddText(" de ")
		paragraph.AddNumPagesField()
		paragraph.Format.Font.Size = 9
		paragraph.Format.Alignment = ParagraphAlignment.Center

		' The store address frame is placed 3 cm from the top edge of the page and aligned to the
		' left margin; the customer frame below uses the same size and top, aligned right, so the
		' two sit side by side.
		Me._AddressFrame = section.AddTextFrame()
		Me._AddressFrame.Height = "3.0cm"
		Me._AddressFrame.Width = "6.0cm"
		Me._AddressFrame.Left = Shapes.ShapePosition.Left

		Me._AddressFrame.RelativeHorizontal = Shapes.RelativeHorizontal.Margin
		Me._AddressFrame.Top = "3.0cm"
		Me._AddressFrame.RelativeVertical = Shapes.RelativeVertical.Page

		Me._AddressClientFrame = section.AddTextFrame()
		Me._AddressClientFrame.Height = "3.0cm"
		Me._AddressClientFrame.Width = "6.0cm"
		Me._AddressClientFrame.Left = Shapes.ShapePosition.Right
		Me._AddressClientFrame.RelativeHorizontal = Shapes.RelativeHorizontal.Margin
		Me._AddressClientFrame.Top = "3.0cm"
		Me._AddressClientFrame.RelativeVertical = Shapes.RelativeVertical.Page

		' The 3 cm space before this heading pushes it below the two address frames, which float
		' as shapes and take up no room in the text flow.
		paragraph = section.AddParagraph()
		paragraph.Format.SpaceBefore = "3cm"
		paragraph.AddFormattedText("DISEÑO", TextFormat.Bold)
		paragraph.Format.Borders.Width = 0.5
		paragraph.Format.Borders.Color = MigraDocCore.DocumentObjectModel.Colors.Gray
		paragraph.Format.Shading.Color = MigraDocCore.DocumentObjectModel.Colors.Snow
		paragraph.Format.SpaceAfter = "1cm"


		' The scene image is added only if its file exists; it is 18 cm wide and centred on the
		' margin area.
		If System.IO.File.Exists(GlobalesVariables.GImagenFromScene) Then
			Dim imageFromScene As Shapes.Image = section.AddParagraph.AddImage(ImageSource.FromFile(GlobalesVariables.GImagenFromScene))
			imageFromScene.Width = "18cm"
			imageFromScene.RelativeVertical = Shapes.RelativeVertical.Line
			imageFromScene.RelativeHorizontal = Shapes.RelativeHorizontal.Margin
			imageFromScene.Top = Shapes.ShapePosition.Center
			imageFromScene.Left = Shapes.ShapePosition.Center
		End If

		' Pagina presupuesto
		section = Me._PdfDocument.AddSection()
		' Starts the quote part of the document with a page break at the beginning of the second
		' section.
		section.AddPageBreak()

		paragraph = section.AddParagraph()
		paragraph.Format.SpaceBefore = "1cm"
		paragraph.Style = "Reference"
		paragraph.AddFormattedText("PRESUPUESTO", TextFormat.Bold)
		paragraph.Format.Borders.Width = 0.5
		paragraph.Format.Borders.Color = MigraDocCore.DocumentObjectModel.Colors.Gray
		paragraph.Format.Shading.Color = MigraDocCore.DocumentObjectModel.Colors.Snow
		paragraph.AddTab()
		paragraph.AddTab()
		' Date field in day.month.year format; it shows the date on which the document is
		' rendered.
		paragraph.AddDateField("dd.MM.yyyy")

		' Finishes table with five columns of 3 + 6 + 1 + 3 + 6 = 19 cm. FillContent writes
		' label/value pairs into columns 0–1 and 3–4 and leaves the 1 cm column 2 empty as a gap.
		Me._TableAcabadosGenerales = section.AddTable()
		Me._TableAcabadosGenerales.Style = "Table"


		Dim column1 = Me._TableAcabadosGenerales.AddColumn("3cm")
		Dim column2 = Me._TableAcabadosGenerales.AddColumn("6cm")
		Dim column3 = Me._TableAcabadosGenerales.AddColumn("1cm")
		Dim column4 = Me._TableAcabadosGenerales.AddColumn("3cm")
		Dim column5 = Me._TableAcabadosGenerales.AddColumn("6cm")
		column1.Format.Alignment = ParagraphAlignment.Left
		column2.Format.Alignment = ParagraphAlignment.Left
		column3.Format.Alignment = ParagraphAlignment.Left
		column4.Format.Alignment = ParagraphAlignment.Left
		column5.Format.Alignment = ParagraphAlignment.Left


		paragraph = section.AddParagraph()
		paragraph.Format.SpaceBefore = "0.2cm"

		' Create the item table
		Me._Table = section.AddTable()
		' Item table; the ten columns in order hold position, quantity, reference, type number,
		' opening side, width, description, an empty column, gross amount and net amount.
		Me._Table.Style = "Table"
		Me._Table.Borders.Color = TableBorder
		Me._Table.Borders.Width = 0.25
		Me._Table.Borders.Left.Width = 0.5
		Me._Table.Borders.Right.Width = 0.5
		Me._Table.Rows.LeftIndent = 0

		' Before you can add a row, you must define the columns
		column1 = Me._Table.AddColumn("0.6cm")
		column1.Format.Alignment = ParagraphAlignment.Right
		column2 = Me._Table.AddColumn("0.8cm")
		column2.Format.Alignment = ParagraphAlignment.Right
		column3 = Me._Table.AddColumn("3cm")
		column3.Format.Alignment = ParagraphAlignment.Right
		column4 = Me._Table.AddColumn("3cm")
		column4.Format.Alignment = ParagraphAlignment.Right
		column5 = Me._Table.AddColumn("0.5cm")
		column5.Format.Alignment = ParagraphAlignment.Right
		Dim column6 = Me._Table.AddColumn("0.8cm")
		column6.Format.Alignment = ParagraphAlignment.Right
		Dim column7 = Me._Table.AddColumn("6.5cm")
		column7.Format.Alignment = ParagraphAlignment.Right
		Dim column8 = Me._Table.AddColumn("0.8cm")
		column8.Format.Alignment = ParagraphAlignment.Right
		Dim column9 = Me._Table.AddColumn("1.6cm")
		column9.Format.Alignment = ParagraphAlignment.Right
		Dim column10 = Me._Table.AddColumn("1.6cm")
		column10.Format.Alignment = ParagraphAlignment.Right

		' Create the header of the table
		Dim row As Row = Me._Table.AddRow()
		' HeadingFormat makes MigraDoc repeat this row at the top of every page the table runs
		' onto.
		row.HeadingFormat = True
		row.Format.Alignment = ParagraphAlignment.Left
		row.Format.Font.Bold = True
		row.Shading.Color = TableBlue
		row.Cells(0).AddParagraph("Pos")
		row.Cells(0).Format.Alignment = ParagraphAlignment.Left
		row.Cells(1).AddParagraph("Cant.")
		row.Cells(1).Format.Alignment = ParagraphAlignment.Left
		row.Cells(2).AddParagraph("Referencia")
		row.Cells(2).Format.Alignment = ParagraphAlignment.Left
		row.Cells(3).AddParagraph("Nº Tipo")
		row.Cells(3).Format.Alignment = ParagraphAlignment.Left
		row.Cells(4).AddParagraph("B")
		row.Cells(4).Format.Alignment = ParagraphAlignment.Left
		row.Cells(5).AddParagraph("Anch.")
		row.Cells(5).Format.Alignment = ParagraphAlignment.Left
		row.Cells(6).AddParagraph("Descripción")
		row.Cells(6).Format.Alignment = ParagraphAlignment.Left
		row.Cells(7).AddParagraph("GM")
		row.Cells(7).Format.Alignment = ParagraphAlignment.Left
		row.Cells(8).AddParagraph("Bruto en €")
		row.Cells(8).Format.Alignment = ParagraphAlignment.Left
		row.Cells(9).AddParagraph("Neto en €")
		row.Cells(9).Format.Alignment = ParagraphAlignment.Left


		' Draws a 0.75 pt single box around the heading row only: starting at column 0, row 0,
		' spanning 10 columns and 1 row.
		Me._Table.SetEdge(0, 0, 10, 1, MigraDocCore.DocumentObjectModel.Tables.Edge.Box, BorderStyle.[Single], 0.75)


		' Create the item table
		Me._TableTotal = section.AddTable()
		' The totals table repeats the item table's ten column widths, so its amounts in columns 8
		' and 9 line up under the gross and net columns above it.
		Me._TableTotal.Style = "Table"
		Me._TableTotal.Borders.Color = TableBorder
		Me._TableTotal.Borders.Width = 0.25
		Me._TableTotal.Borders.Left.Width = 0.5
		Me._TableTotal.Borders.Right.Width = 0.5
		Me._TableTotal.Rows.LeftIndent = 0

		' Before you can add a row, you must define the columns
		column1 = Me._TableTotal.AddColumn("0.6cm")
		column1.Format.Alignment = ParagraphAlignment.Right
		column2 = Me._TableTotal.AddColumn("0.8cm")
		column2.Format.Alignment = ParagraphAlignment.Right
		column3 = Me._TableTotal.AddColumn("3cm")
		column3.Format.Alignment = ParagraphAlignment.Right
		column4 = Me._TableTotal.AddColumn("3cm")
		column4.Format.Alignment = ParagraphAlignment.Right
		column5 = Me._TableTotal.AddColumn("0.5cm")
		column5.Format.Alignment = ParagraphAlignment.Right
		column6 = Me._TableTotal.AddColumn("0.8cm")
		column6.Format.Alignment = ParagraphAlignment.Right
		column7 = Me._TableTotal.AddColumn("6.5cm")
		column7.Format.Alignment = ParagraphAlignment.Right
		column8 = Me._TableTotal.AddColumn("0.8cm")
		column8.Format.Alignment = ParagraphAlignment.Right
		column9 = Me._TableTotal.AddColumn("1.6cm")
		column9.Format.Alignment = ParagraphAlignment.Right
		column10 = Me._TableTotal.AddColumn("1.6cm")
		column10.Format.Alignment = ParagraphAlignment.Right

		' Create the header of the table
		row = Me._TableTotal.AddRow()
		row.HeadingFormat = True
		row.Format.Alignment = ParagraphAlignment.Left
		row.Format.Font.Bold = True
		row.Shading.Color = TableBlue
		' MergeRight = 7 joins cells 0 to 7 into one blank block, leaving cells 8 and 9 for the
		' two amount headings.
		row.Cells(0).MergeRight = 7
		row.Cells(8).AddParagraph("Bruto en €")
		row.Cells(8).Format.Alignment = ParagraphAlignment.Left
		row.Cells(9).AddParagraph("Neto en €")
		row.Cells(9).Format.Alignment = ParagraphAlignment.Left

	End Sub

	''' <summary>
	''' Reads the scene through QuaneRix.Scene and XmlDocumentReader, and follows SellerId to a user
	''' and then to a site in the setup file to get the store data. It fills the frames and the
	''' finishes table, then adds item rows for three headings: TopicCode 0 for furniture with its
	''' subitems, 6 for accessories and 3 for appliances. Only items whose SupplierId matches the
	''' first furniture item are included. It then writes the VAT, installation and transport
	''' summary, and ends by building the Crystal report helper from the same ItemDO list.
	''' </summary>
	Private Sub FillContent()

		' The Scene object supplies the volumes, the scene name, the setup file path and the
		' customer data used below.
		Dim esceneInsitutil As QuaneRix.Scene = New QuaneRix.Scene(0, Me._Path)

		' The sum stays in its original scale here; AddParametrosHelper converts and increments
		' it.
		Me._Volumen = esceneInsitutil.MueblesVolumen + esceneInsitutil.ElectroVolumen

		Dim xmlReader As New XmlDocumentReader(Me._Path)

		Dim xmlDocument As XmlDocument = xmlReader.CreateDocument()


		' One list per report data table: the helper expects ldoc and its field list, built by
		' GeneraListaCampos, to correspond, and ldoc receives only the items list once all three
		' item loops are done.
		Dim ldoc As List(Of IEnumerable(Of IObjectable)) = New List(Of IEnumerable(Of IObjectable))
		Dim items As List(Of IObjectable) = New List(Of IObjectable)


		' Leemos la cabecera del xml

		' Scene
		xmlReader.SelectItem("/Scene")

		' Añadimos la referencia del diseño
		GlobalesVariables.GReferenciaScene = esceneInsitutil.Nombre
		' The setup path must be stored before the setup reader below is created from it.
		GlobalesVariables.GSetupFullPath = esceneInsitutil.SetupFullFileName

		' Obtenemos los datos del comercial que ha realizado el diseño
		Dim comercialCodigo As String = esceneInsitutil.Cliente.CodigoComercial


		Dim esetupReader As New XmlDocumentReader(GlobalesVariables.GSetupFullPath)

		Dim navegator As XPathNavigator = xmlReader.SelectItem("/Scene")
		' The store lookup is a chain. SellerId on /Scene selects the setup User with that
		' Identifier, its SiteCode selects the Site with that Code, and every store field below is
		' read from that Site.
		Dim sellerId As String = xmlReader.GetValue(navegator, "SellerId")


		Dim navegatorUser = esetupReader.SelectItem("/Setup/Users/User[@Identifier='" + sellerId + "']")
		Dim siteCode As String = esetupReader.GetValue(navegatorUser, "SiteCode")

		Dim navegatorSite = esetupReader.SelectItem("/Setup/Sites/Site[@Code='" + siteCode + "']")


		Dim storeCompany As String = esetupReader.GetValue(navegatorSite, "Company")
		Dim storeIntracommunityVATNumber As String = esetupReader.GetValue(navegatorSite, "IntracommunityVATNumber")
		Dim storeAddress1 As String = esetupReader.GetValue(navegatorSite, "Address/Address1")
		Dim storeAddress2 As String = esetupReader.GetValue(navegatorSite, "Address/Address2")
		Dim storeAddress3 As String = esetupReader.GetValue(navegatorSite, "Address/Address3")
		Dim storeZipCode As String = esetupReader.GetValue(navegatorSite, "Address/ZipCode")
		Dim storeCity As String = esetupReader.GetValue(navegatorSite, "Address/City")
		Dim storeEmail As String = esetupReader.GetValue(navegatorSite, "Email")


		' Tienda
		Me._HeaderFrame.AddParagraph.AddText("Referencia: " + GlobalesVariables.GReferenciaScene)
		GlobalesVariables.GReferenciaScene = Trim(xmlReader.SelectItem("/Scene").GetAttribute("Name", ""))

		Dim paragraph As Paragraph = Me._AddressFrame.AddParagraph()
		paragraph.AddText(storeCompany)
		paragraph.AddLineBreak()
		paragraph.AddText(storeAddress1)
		paragraph.AddLineBreak()
		If (Not String.IsNullOrEmpty(storeAddress2)) Then
			paragraph.AddText(storeAddress2)
			paragraph.AddLineBreak()
		End If
		If (Not String.IsNullOrEmpty(storeAddress3)) Then
			paragraph.AddText(storeAddress3)
			paragraph.AddLineBreak()
		End If
		paragraph.AddText(storeZipCode + "(" + storeCity + ")")
		paragraph.AddLineBreak()
		paragraph.AddText(storeEmail)
		paragraph.AddLineBreak()
		paragraph.AddText(storeIntracommunityVATNumber)

		' Cliente
		Dim navClienteScene As XPathNavigator = xmlReader.SelectItem("/Scene")
		' The surname comes from the Scene object and the first name from the XML. The
		' postcode/city line is written only when the city is not empty, and the e-mail ends the
		' block without a trailing line break.
		Dim customer As String = esceneInsitutil.Cliente.Apellidos
		Dim customerFirstName As String = xmlReader.GetValue(navClienteScene, "CustomerFirstName")
		Dim customerAddress1 As String = xmlReader.GetValue(navClienteScene, "CustomerAddress1")
		Dim customerAddress2 As String = xmlReader.GetValue(navClienteScene, "CustomerAddress2")
		Dim customerAddress3 As String = xmlReader.GetValue(navClienteScene, "CustomerAddress3")
		Dim customerZipCode As String = xmlReader.GetValue(navClienteScene, "CustomerZipCode")
		Dim customerCity As String = xmlReader.GetValue(navClienteScene, "CustomerCity")
		Dim customerTel1 As String = xmlReader.GetValue(navClienteScene, "CustomerTel1")
		Dim customerEmail As String = xmlReader.GetValue(navClienteScene, "CustomerEmail")

		paragraph = Me._AddressClientFrame.AddParagraph()
		paragraph.AddText(customer + " " + customerFirstName)
		paragraph.AddLineBreak()
		paragraph.AddText(customerAddress1)
		paragraph.AddLineBreak()
		If (Not String.IsNullOrEmpty(customerAddress2)) Then
			paragraph.AddText(customerAddress2)
			paragraph.AddLineBreak()
		End If
		If (Not String.IsNullOrEmpty(customerAddress3)) Then
			paragraph.AddText(customerAddress3)
			paragraph.AddLineBreak()
		End If
		If (Not String.IsNullOrEmpty(customerCity)) Then
			paragraph.AddText(customerZipCode + "(" + customerCity + ")")
			paragraph.AddLineBreak()
		End If
		paragraph.AddText(customerEmail)


		' Establecemos el programa y el grupo de precios
		Dim navegatormodel As XPathNavigator = xmlReader.SelectItem("/Scene/Headings/Heading/Model")
		Dim modelCode As String = navegatormodel.GetAttribute("Code", "")
		Dim modelPriceColumn As String = navegatormodel.GetAttribute("PriceColumn", "")
		Dim modelName As String = navegatormodel.GetAttribute("Name", "")
		GlobalesVariables.GModelForDiscount = GlobalesVariables.IsModelForDiscount(modelName)
		' Each finishes row pairs a label and a value in columns 0–1 and another pair in columns
		' 3–4.
		Dim row As Row = Me._TableAcabadosGenerales.AddRow()
		row.Cells(0).Format.Alignment = ParagraphAlignment.Left
		row.Cells(0).AddParagraph("Programa")
		row.Cells(1).AddParagraph(modelCode + " " + modelName)
		row.Cells(3).Format.Alignment = ParagraphAlignment.Left
		row.Cells(3).AddParagraph("Grupo de precio")
		row.Cells(4).AddParagraph(modelPriceColumn)


		' Type 5 details of the TopicCode 0 heading. The first one found fills the "vista" pair;
		' every later one overwrites the "oculta" pair, so with three such details the third one
		' wins. With none, all four strings stay empty.
		Dim momentHeadingsIterator As XPathNodeIterator = xmlReader.Navigator.Select("/Scene/Headings/Heading[@TopicCode='0']/Detail[@Type='5']")
		Dim momentHeadingNavigator As XPathNavigator = Nothing
		Dim momentHeadingIndex As Integer = 0
		Dim rectificadoCaraVista As String = ""
		Dim rectificadoCaraVistaName As String = ""
		Dim rectificadoCaraOculta As String = ""
		Dim rectificadoCaraOcultaName As String = ""
		Do While momentHeadingsIterator.MoveNext()
			momentHeadingNavigator = momentHeadingsIterator.Current
			If (momentHeadingIndex = 0) Then
				rectificadoCaraVista = xmlReader.GetValue(momentHeadingNavigator, "Code")
				rectificadoCaraVistaName = xmlReader.GetValue(momentHeadingNavigator, "Name")
			Else
				rectificadoCaraOculta = xmlReader.GetValue(momentHeadingNavigator, "Code")
				rectificadoCaraOcultaName = xmlReader.GetValue(momentHeadingNavigator, "Name")
			End If
			momentHeadingIndex += 1
		Loop

		' Only details of the TopicCode 0 heading whose Name equals the model name are read. Each
		' Type value fills one Code/Name pair, a repeated type overwrites the earlier one, and
		' types that are not listed are ignored.
		Dim itemsIterator As XPathNodeIterator = xmlReader.Navigator.Select("/Scene/Headings/Heading[@TopicCode='0' and @Name='" + modelName + "']/Detail")
		Dim itemNavigator As XPathNavigator = Nothing

		' Type 26
		Dim modelFrenteCode As String = ""
		Dim modelFrenteName As String = ""

		' Type 3
		Dim modelColorCarcasaInteriorCode As String = ""
		Dim modelColorCarcasaInteriorName As String = ""

		' Type 30
		Dim modelCristalCode As String = ""
		Dim modelCristalName As String = ""

		' Type 7
		Dim modelAlturaZocaloName As String = ""

		' Type 8
		Dim modelEncimeraCode As String = ""
		Dim modelEncimeraName As String = ""

		' Type 9
		Dim modelEncimeraCantosCode As String = ""
		Dim modelEncimeraCantosName As String = ""

		' Type 10
		Dim modelZocaloCode As String = ""
		Dim modelZocaloName As String = ""

		' Type 11
		Dim modelCornisaCode As String = ""
		Dim modelCornisaName As String = ""

		' Type 12
		Dim modelTapaluzCode As String = ""
		Dim modelTapaluzName As String = ""

		' Type 16
		Dim modelCascoDecorativoCode As String = ""
		Dim modelCascoDecorativoName As String = ""


		Do While itemsIterator.MoveNext()
			itemNavigator = itemsIterator.Current
			Select Case itemNavigator.GetAttribute("Type", "")
				' Type 5 is skipped here because the previous loop already read those details.
				Case "5"
				Case "26"
					modelFrenteCode = xmlReader.GetValue(itemNavigator, "Code")
					modelFrenteName = xmlReader.GetValue(itemNavigator, "Name")
				Case "3"
					modelColorCarcasaInteriorCode = xmlReader.GetValue(itemNavigator, "Code")
					modelColorCarcasaInteriorName = xmlReader.GetValue(itemNavigator, "Name")
				Case "30"
					modelCristalCode = xmlReader.GetValue(itemNavigator, "Code")
					modelCristalName = xmlReader.GetValue(itemNavigator, "Name")
				Case "7"
					Dim code = xmlReader.GetValue(itemNavigator, "Code")
					modelAlturaZocaloName = xmlReader.GetValue(itemNavigator, "Name")
				Case "8"
					modelEncimeraCode = xmlReader.GetValue(itemNavigator, "Code")
					modelEncimeraName = xmlReader.GetValue(itemNavigator, "Name")
				Case "9"
					modelEncimeraCantosCode = xmlReader.GetValue(itemNavigator, "Code")
					modelEncimeraCantosName = xmlReader.GetValue(itemNavigator, "Name")
				Case "10"
					modelZocaloCode = xmlReader.GetValue(itemNavigator, "Code")
					modelZocaloName = xmlReader.GetValue(itemNavigator, "Name")
				Case "11"
					modelCornisaCode = xmlReader.GetValue(itemNavigator, "Code")
					modelCornisaName = xmlReader.GetValue(itemNavigator, "Name")
				Case "12"
					modelTapaluzCode = xmlReader.GetValue(itemNavigator, "Code")
					modelTapaluzName = xmlReader.GetValue(itemNavigator, "Name")
				Case "16"
					modelCascoDecorativoCode = xmlReader.GetValue(itemNavigator, "Code")
					modelCascoDecorativoName = xmlReader.GetValue(itemNavigator, "Name")
			End Select
		Loop

		' rectificadoVista
		' rectificadoOculto
		Dim rectificadoVistaNav As XPathNavigator = xmlReader.SelectItem("/Scene/Headings/Heading/Detail[@Type='26']")
		Dim rectificadoOcultoNav As XPathNavigator = xmlReader.SelectItem("/Scene/Headings/Heading/Detail[@Type='3']")

		Dim rectificadoVista As String = xmlReader.GetValue(rectificadoVistaNav, "Code")
		Dim rectificadoOculto As String = xmlReader.GetValue(rectificadoOcultoNav, "Code")
		' Nº de Frente
		row = Me._TableAcabadosGenerales.AddRow()
		row.Cells(0).Format.Alignment = ParagraphAlignment.Left
		row.Cells(0).AddParagraph("Nº de Frente")
		row.Cells(1).AddParagraph(modelFrenteCode + " " + modelFrenteName)
		row.Cells(3).Format.Alignment = ParagraphAlignment.Left
		row.Cells(3).AddParagraph("Altura de zócalo")
		row.Cells(4).AddParagraph(modelAlturaZocaloName)

		' Preforación
		row = Me._TableAcabadosGenerales.AddRow()
		row.Cells(0).Format.Alignment = ParagraphAlignment.Left
		row.Cells(0).AddParagraph("Preforación")
		row.Cells(1).AddParagraph(rectificadoCaraVistaName)
		row.Cells(3).Format.Alignment = ParagraphAlignment.Left
		row.Cells(3).AddParagraph("Tirador")
		row.Cells(4).AddParagraph(rectificadoCaraOculta + " " + rectificadoCaraOcultaName)

		' Color carcasa
		row = Me._TableAcabadosGenerales.AddRow()
		row.Cells(0).Format.Alignment = ParagraphAlignment.Left
		row.Cells(0).AddParagraph("Color de carcasa")
		row.Cells(1).AddParagraph(modelColorCarcasaInteriorCode + " " + modelColorCarcasaInteriorName)
		row.Cells(3).Format.Alignment = ParagraphAlignment.Left
		row.Cells(3).AddParagraph("Zócalo")
		row.Cells(4).AddParagraph(modelZocaloCode + " " + modelZocaloName)

		' Encimera
		row = Me._TableAcabadosGenerales.AddRow()
		row.Cells(0).Format.Alignment = ParagraphAlignment.Left
		row.Cells(0).AddParagraph("Encimera")
		row.Cells(1).AddParagraph(modelEncimeraCode + " " + modelEncimeraName)
		row.Cells(3).Format.Alignment = ParagraphAlignment.Left
		row.Cells(3).AddParagraph("Encimera Cantos")
		row.Cells(4).AddParagraph(modelEncimeraCantosCode + " " + modelEncimeraCantosName)


		' Cornisa
		row = Me._TableAcabadosGenerales.AddRow()
		row.Cells(0).Format.Alignment = ParagraphAlignment.Left
		row.Cells(0).AddParagraph("Cornisa")
		row.Cells(1).AddParagraph(modelCornisaCode + " " + modelCornisaName)
		row.Cells(3).Format.Alignment = ParagraphAlignment.Left
		row.Cells(3).AddParagraph("Cristal")
		row.Cells(4).AddParagraph(modelCristalCode + " " + modelCristalName)

		' Tapaluz
		row = Me._TableAcabadosGenerales.AddRow()
		row.Cells(0).Format.Alignment = ParagraphAlignment.Left
		row.Cells(0).AddParagraph("Tapaluz")
		row.Cells(1).AddParagraph(modelTapaluzCode + " " + modelTapaluzName)
		row.Cells(3).Format.Alignment = ParagraphAlignment.Left
		row.Cells(3).AddParagraph("Casco decorativo")
		row.Cells(4).AddParagraph(modelCascoDecorativoCode + " " + modelCascoDecorativoName)


		' Aqui empieza el detalle de precios.
		Dim posicion As Integer = 1
		Dim modelTotalBruto As Double = 0.0
		Dim modelTotalNeto As Double = 0.0
		Dim modelTotalAcc As Double = 0.0
		Dim modelTotalEle As Double = 0.0
		Dim itemsMuebleIterator As XPathNodeIterator = xmlReader.Navigator.Select("/Scene/Headings/Heading[@TopicCode='0']/Items/*")
		Dim itemNav As XPathNavigator = Nothing
		' GIVA is a percentage; for example, 21 becomes 0.21 for the multiplications below.
		Dim ivaGenerico As Double = GlobalesVariables.GIVA / 100.0

		Do While itemsMuebleIterator.MoveNext()
			itemNav = itemsMuebleIterator.Current
			Dim supplier As String = xmlReader.GetValue(itemNav, "SupplierId")
			' The first furniture item sets GSupplier, so every later furniture, accessory and
			' appliance item from a different supplier is left out and does not advance posicion.
			' If there are no furniture items, the accessory and appliance loops compare against
			' whatever GSupplier already holds.
			If (posicion = 1) Then
				GlobalesVariables.GSupplier = xmlReader.GetValue(itemNav, "SupplierId")
			End If
			If (supplier.CompareTo(GlobalesVariables.GSupplier) = 0) Then
				Dim reference As String = itemNav.GetAttribute("Reference", "")
				Dim numeroTipo As String = itemNav.GetAttribute("Code", "")
				Dim apertura As String = ""
				Dim aperturaParam As String = itemNav.GetAttribute("Direction", "")
				' Direction "1" is shown as "D", "0" as "I", and any other value leaves the column
				' blank.
				If (aperturaParam.CompareTo("1") = 0) Then
					apertura = "D"
				ElseIf (aperturaParam.CompareTo("0") = 0) Then
					apertura = "I"
				End If
				Dim itemId As String = xmlReader.GetValue(itemNav, "ItemId")
				Dim itemDescription As String = ""
				itemDescription = xmlReader.GetValue(itemNav, "Description")

				' Programa
				Dim navegatormodelItem As XPathNavigator = xmlReader.SelectItem("/Scene/Headings/Heading/Items/Item[ItemId='" & itemId & "']/Model")
				Dim itemModelCode As String = ""
				Dim itemModelPriceColumn As String = ""
				Dim itemModelName As String = ""
				If (Not navegatormodelItem Is Nothing) Then
					itemModelCode = navegatormodelItem.GetAttribute("Code", "")
					itemModelPriceColumn = navegatormodelItem.GetAttribute("PriceColumn", "")
					itemModelName = navegatormodelItem.GetAttribute("Name", "")
					If (itemModelCode.CompareTo(modelCode) <> 0) Then
						itemDescription += vbCrLf + "Programa: " + itemModelCode + " " + itemModelName + " (" + itemModelPriceColumn + ")"
					End If
				End If

				' Para añadir el color que tiene seleccionado el item
				Dim subItemsIterator As XPathNodeIterator = xmlReader.Navigator.Select("/Scene/Headings/Heading[@TopicCode='0']/Items/Item[ItemId='" & itemId & "']/*")
				Dim subItemNav As XPathNavigator = Nothing
				Do While subItemsIterator.MoveNext()
					subItemNav = subItemsIterator.Current
					Dim subItemType As String = subItemNav.GetAttribute("Type", "")
					If (subItemType.CompareTo("51") = 0 Or subItemType.CompareTo("50") = 0 Or subItemType.CompareTo("8") = 0) Then
						Dim codeSubItem = xmlReader.GetValue(subItemNav, "Code")
						Dim nameSubItem = xmlReader.GetValue(subItemNav, "Name")
						itemDescription += vbCrLf + "Color: " + codeSubItem + " " + nameSubItem
					End If
				Loop

				' Obtener la cantidad y el precio neto
				Dim itemCantidad = xmlReader.GetValueAsDouble(itemNav, "Quantity")
				Dim itemPrecio As Double = 0.0
				itemPrecio = xmlReader.GetValueAsDouble(itemNav, "PurchasePrice")

				' Para el presupuesto obtener el precio venta, para el pedido el precio neto.
				If (_EsPresupuesto) Then
					itemPrecio = GlobalesVariables.PrecioItemMueble(xmlReader.GetValueAsDouble(itemNav, "PurchasePrice"))

				End If
				' itemPrecioNeto is never assigned again, so the net amount of every furniture
				' line is 0 and column 9 of these rows stays empty.
				Dim itemPrecioNeto As Double = 0.0
				Dim itemDx = xmlReader.GetValue(itemNav, "Dx")
				' Fila para cada item del modelo de mueble.
				row = Me._Table.AddRow()
				row.TopPadding = 1.5
				row.Cells(0).Shading.Color = TableGray
				row.Cells(0).Format.Alignment = ParagraphAlignment.Left
				' The integer position and the quantity are converted to text by AddParagraph's
				' string parameter.
				row.Cells(0).AddParagraph(posicion)
				row.Cells(1).Format.Alignment = ParagraphAlignment.Left
				row.Cells(1).AddParagraph(itemCantidad)
				row.Cells(2).Format.Alignment = ParagraphAlignment.Left
				row.Cells(2).AddParagraph(reference)
				row.Cells(3).Format.Alignment = ParagraphAlignment.Left
				row.Cells(3).AddParagraph(numeroTipo)
				row.Cells(4).Format.Alignment = ParagraphAlignment.Left
				row.Cells(4).AddParagraph(apertura)
				row.Cells(5).Format.Alignment = ParagraphAlignment.Left
				row.Cells(5).AddParagraph(itemDx)
				row.Cells(6).Format.Alignment = ParagraphAlignment.Left
				row.Cells(6).AddParagraph(itemDescription)
				row.Cells(7).Format.Alignment = ParagraphAlignment.Left
				row.Cells(7).AddParagraph("")
				' Gross line amount is quantity times unit price; for example, 2 × 150 gives 300,
				' shown as "300.00" with the current culture's decimal separator.
				Dim modelPrecioTotalBrutoModelo As Double = itemCantidad * itemPrecio
				Dim modelPrecioTotalNetoModelo As Double = itemCantidad * itemPrecioNeto
				row.Cells(8).Format.Alignment = ParagraphAlignment.Right
				row.Cells(8).AddParagraph(modelPrecioTotalBrutoModelo.ToString("0.00"))

				' The ItemDO copies the row for the report. Clase "0M" marks furniture lines, and
				' accessories and appliances below use "2A" and "1E".
				Dim itemDO As New ItemDO
				itemDO.Referencia = reference
				itemDO.Ancho = itemDx
				itemDO.Apertura = apertura
				itemDO.Cantidad = itemCantidad
				itemDO.Codigo = numeroTipo 'posición código
				itemDO.Descripcion = itemDescription 'Posición discripción
				itemDO.Posicion = posicion
				itemDO.PrecioBruto = modelPrecioTotalBrutoModelo
				itemDO.PrecioNeto = modelPrecioTotalNetoModelo
				itemDO.Tipo = numeroTipo
				' campo para diferenciar lineas en crystal report
				itemDO.Clase = "0M"

				items.Add(itemDO)


				' Recorremos todos los subitem para añadirlos a la tabla
				Dim subItemIterator As XPathNodeIterator = itemNav.SelectChildren("SubItems", "")
				subItemIterator.MoveNext()
				Dim subItemsNav As XPathNavigator = subItemIterator.Current
				subItemIterator = subItemsNav.SelectChildren("SubItem", "")
				Do While subItemIterator.MoveNext()
					Dim subItem As ItemDO = New ItemDO
					subItemsNav = subItemIterator.Current()
					subItem.ItemDOFromXml(xmlReader, subItemsNav, rectificadoVista, If(_EsPresupuesto, "pre", "ped"))
					Dim row2 As Row = Me._Table.AddRow()
					' RowFromItemDO gets the current position and the running furniture total
					' before this item's own amount is added.
					subItem.RowFromItemDO(row2, TableGray, posicion, modelTotalBruto)
					subItem.PrecioBruto = subItem.Cantidad * subItem.PrecioBruto
					subItem.Clase = "0M"
					items.Add(subItem)
				Loop
				' The parent's amount joins the furniture total only after all of its subitems
				' have been handled.
				modelTotalBruto += modelPrecioTotalBrutoModelo
				posicion += 1
			End If
		Loop

		' Furniture total row: cells 0–7 are merged for the label, and the sum goes in the gross
		' column with a " €" suffix.
		row = Me._Table.AddRow()
		row.Cells(0).Borders.Visible = False
		row.Cells(0).AddParagraph("Total")
		row.Cells(0).Format.Font.Bold = True
		row.Cells(0).Format.Alignment = ParagraphAlignment.Right
		row.Cells(0).MergeRight = 7

		row.Cells(8).AddParagraph(modelTotalBruto.ToString("0.00") + " €")


		' Ahora los accesorios ACCESORIOS
		Dim iteratorAcc As XPathNodeIterator = xmlReader.Navigator.Select("/Scene/Headings/Heading[@TopicCode='6']/Items/*")
		Dim navAcc As XPathNavigator = Nothing
		' posItemAcc counts matching accessories so that the blank spacer row and the bold
		' "ACCESORIOS" row are added only before the first one; isFirstAcc later decides whether
		' an accessory total row is written.
		Dim isFirstAcc As Boolean = False
		Dim posItemAcc As Integer = 0
		Do While iteratorAcc.MoveNext()
			navAcc = iteratorAcc.Current
			Dim supplier As String = xmlReader.GetValue(navAcc, "SupplierId")
			If (supplier.CompareTo(GlobalesVariables.GSupplier) = 0) Then
				posItemAcc += 1
				isFirstAcc = True
				Dim reference As String = navAcc.GetAttribute("Reference", "")
				Dim numeroTipo As String = navAcc.GetAttribute("Code", "")
				Dim itemDescription As String = ""
				' Children are found by the Reference attribute, and the description is rebuilt
				' for each child, so only the last child decides: if its Type is 50 a "Color:"
				' line is added, otherwise it is the plain description. An item with no children
				' keeps an empty description.
				Dim navAccColor As XPathNodeIterator = xmlReader.Navigator.Select("/Scene/Headings/Heading[@TopicCode='6']/Items/Item[@Reference='" & reference & "']/*")
				Dim navColor As XPathNavigator = Nothing
				Do While navAccColor.MoveNext()
					navColor = navAccColor.Current
					If (navColor.GetAttribute("Type", "") = "50") Then
						Dim codeSubItem = xmlReader.GetValue(navColor, "Code")
						Dim nameSubItem = xmlReader.GetValue(navColor, "Name")
						itemDescription = xmlReader.GetValue(navAcc, "Description") + vbCrLf + "Color: " + codeSubItem + " " + nameSubItem
					Else
						itemDescription = xmlReader.GetValue(navAcc, "Description")
					End If
				Loop
				' Obtener la cantidad y el precio neto
				Dim itemCantidad = xmlReader.GetValueAsDouble(navAcc, "Quantity")
				Dim itemPrecio As Double = 0.0
				itemPrecio = xmlReader.GetValueAsDouble(navAcc, "PurchasePrice")
				' As with furniture, a quote replaces the purchase price with the result of
				' PrecioItemAcc.
				If (_EsPresupuesto) Then
					itemPrecio = GlobalesVariables.PrecioItemAcc(xmlReader.GetValueAsDouble(navAcc, "PurchasePrice"))
				End If
				' Fila para cada item del modelo de mueble.
				Dim itemDx = xmlReader.GetValue(navAcc, "Dx")
				If (posItemAcc = 1) Then
					' Accesorios
					Dim row2 As Row = Me._Table.AddRow()
					row2.TopPadding = 1.5
					row2.Borders.Visible = False
					row2 = Me._Table.AddRow()
					row2.TopPadding = 1.5
					row2.Cells(0).Format.Alignment = ParagraphAlignment.Left
					row2.Cells(0).AddParagraph("ACCESORIOS")
					row2.Borders.Visible = False
					row2.Cells(0).Format.Font.Bold = True
				End If
				row = Me._Table.AddRow()
				row.TopPadding = 1.5
				row.Cells(0).Shading.Color = TableGray
				row.Cells(0).Format.Alignment = ParagraphAlignment.Left
				row.Cells(0).AddParagraph(posicion)
				row.Cells(1).Format.Alignment = ParagraphAlignment.Left
				row.Cells(1).AddParagraph(itemCantidad)
				row.Cells(2).Format.Alignment = ParagraphAlignment.Left
				row.Cells(2).AddParagraph(reference)
				row.Cells(3).Format.Alignment = ParagraphAlignment.Left
				row.Cells(3).AddParagraph(numeroTipo)
				row.Cells(4).Format.Alignment = ParagraphAlignment.Left
				row.Cells(4).AddParagraph("")
				row.Cells(5).Format.Alignment = ParagraphAlignment.Left
				row.Cells(5).AddParagraph(itemDx)
				row.Cells(6).Format.Alignment = ParagraphAlignment.Left
				row.Cells(6).AddParagraph(itemDescription)
				row.Cells(7).Format.Alignment = ParagraphAlignment.Left
				row.Cells(7).AddParagraph("")
				' Accessory amounts go only in the net column and into both the net total and the
				' accessory total; the ItemDO records them as PrecioNeto with PrecioBruto set to
				' 0.
				Dim modelPrecioTotalBruto As Double = itemCantidad * itemPrecio
				row.Cells(9).Format.Alignment = ParagraphAlignment.Right
				row.Cells(9).AddParagraph(modelPrecioTotalBruto.ToString("0.00"))
				modelTotalNeto += modelPrecioTotalBruto
				modelTotalAcc += modelPrecioTotalBruto

				Dim itemDO As New ItemDO
				itemDO.Referencia = reference
				itemDO.Ancho = itemDx
				itemDO.Apertura = ""
				itemDO.Cantidad = itemCantidad
				itemDO.Codigo = numeroTipo 'posición código
				itemDO.Descripcion = itemDescription 'Posición discripción
				itemDO.Posicion = posicion
				itemDO.PrecioBruto = 0
				itemDO.PrecioNeto = modelPrecioTotalBruto
				itemDO.Tipo = numeroTipo
				itemDO.Clase = "2A"

				items.Add(itemDO)

				posicion += 1
			End If
		Loop

		' MergeRight = 8 joins cells 0 to 8, so the accessory total sits alone in the net column.
		If (isFirstAcc) Then
			' Se ha añadido al menos un accesorio
			row = Me._Table.AddRow()
			row.Cells(0).Borders.Visible = False
			row.Cells(0).AddParagraph("Total")
			row.Cells(0).Format.Font.Bold = True
			row.Cells(0).Format.Alignment = ParagraphAlignment.Right
			row.Cells(0).MergeRight = 8
			row.Cells(9).AddParagraph(modelTotalAcc.ToString("0.00") + " €")
		End If

		' Ahora los electrodomesticos ELECTRODOMESTICOS
		Dim iteratorEle As XPathNodeIterator = xmlReader.Navigator.Select("/Scene/Headings/Heading[@TopicCode='3']/Items/*")
		Dim navEle As XPathNavigator = Nothing
		Dim isFirstEle As Boolean = False
		Dim posItemEle As Integer = 0
		Do While iteratorEle.MoveNext()
			navEle = iteratorEle.Current
			Dim supplier As String = xmlReader.GetValue(navEle, "SupplierId")
			If (supplier.CompareTo(GlobalesVariables.GSupplier) = 0) Then
				posItemEle += 1
				isFirstEle = True
				Dim reference As String = navEle.GetAttribute("Reference", "")
				Dim numeroTipo As String = navEle.GetAttribute("Code", "")
				Dim itemDescription As String = xmlReader.GetValue(navEle, "Description")
				' Obtener la cantidad y el precio neto
				Dim itemCantidad = xmlReader.GetValueAsDouble(navEle, "Quantity")
				Dim itemDx = xmlReader.GetValue(navEle, "Dx")
				Dim itemPrecio As Double = 0.0
				itemPrecio = xmlReader.GetValueAsDouble(navEle, "PurchasePrice")
				If (_EsPresupuesto) Then
					itemPrecio = GlobalesVariables.PrecioItemEle(xmlReader.GetValueAsDouble(navEle, "PurchasePrice"))
				End If
				If (posItemEle = 1) Then
					Dim row2 As Row = Me._Table.AddRow()
					row2.TopPadding = 1.5
					row2.Borders.Visible = False
					row2 = Me._Table.AddRow()
					row2.TopPadding = 1.5
					row2.Cells(0).Format.Alignment = ParagraphAlignment.Left
					row2.Cells(0).AddParagraph("ELECTRODOMESTICOS")
					row2.Borders.Visible = False
					row2.Cells(0).Format.Font.Bold = True
				End If
				' Fila para cada item del modelo de mueble.
				row = Me._Table.AddRow()
				row.TopPadding = 1.5
				row.Cells(0).Shading.Color = TableGray
				row.Cells(0).Format.Alignment = ParagraphAlignment.Left
				row.Cells(0).AddParagraph(posicion)
				row.Cells(1).Format.Alignment = ParagraphAlignment.Left
				row.Cells(1).AddParagraph(itemCantidad)
				row.Cells(2).Format.Alignment = ParagraphAlignment.Left
				row.Cells(2).AddParagraph(reference)
				row.Cells(3).Format.Alignment = ParagraphAlignment.Left
				row.Cells(3).AddParagraph(numeroTipo)
				row.Cells(4).Format.Alignment = ParagraphAlignment.Left
				row.Cells(4).AddParagraph("")
				row.Cells(5).Format.Alignment = ParagraphAlignment.Left
				row.Cells(5).AddParagraph(itemDx)
				row.Cells(6).Format.Alignment = ParagraphAlignment.Left
				row.Cells(6).AddParagraph(itemDescription)
				row.Cells(7).Format.Alignment = ParagraphAlignment.Left
				row.Cells(7).AddParagraph("")
				Dim modelPrecioTotalBruto As Double = itemCantidad * itemPrecio
				row.Cells(9).Format.Alignment = ParagraphAlignment.Right
				row.Cells(9).AddParagraph(modelPrecioTotalBruto.ToString("0.00"))
				modelTotalNeto += modelPrecioTotalBruto
				modelTotalEle += modelPrecioTotalBruto

				Dim itemDO As New ItemDO
				itemDO.Referencia = reference
				itemDO.Ancho = itemDx
				itemDO.Apertura = ""
				itemDO.Cantidad = itemCantidad
				itemDO.Codigo = numeroTipo 'posición código
				itemDO.Descripcion = itemDescription 'Posición discripción
				itemDO.Posicion = posicion
				itemDO.PrecioBruto = 0.0
				itemDO.PrecioNeto = modelPrecioTotalBruto
				itemDO.Tipo = numeroTipo
				itemDO.Clase = "1E"

				items.Add(itemDO)

				posicion += 1
			End If
		Loop
		If (isFirstEle) Then
			' Se ha añadido al menos un electrodomestico
			row = Me._Table.AddRow()
			row.Cells(0).Borders.Visible = False
			row.Cells(0).AddParagraph("Total")
			row.Cells(0).Format.Font.Bold = True
			row.Cells(0).Format.Alignment = ParagraphAlignment.Right
			row.Cells(0).MergeRight = 8
			row.Cells(9).AddParagraph(modelTotalEle.ToString("0.00") + " €")
		End If
		' Separador
		row = Me._Table.AddRow()
		row.Borders.Visible = False


		' Subtotal
		row = Me._TableTotal.AddRow()
		row.Cells(0).Borders.Visible = False
		row.Cells(0).AddParagraph("Subtotal")
		row.Cells(0).Format.Font.Bold = True
		row.Cells(0).Format.Alignment = ParagraphAlignment.Right
		row.Cells(0).MergeRight = 7
		row.Cells(8).AddParagraph(modelTotalBruto.ToString("0.00") + " €")
		row.Cells(9).AddParagraph(modelTotalNeto.ToString("0.00") + " €")

		' IVA
		Dim ivaMueblesBruto As Double = modelTotalBruto * ivaGenerico
		Dim ivaMueblesNeto As Double = modelTotalNeto * ivaGenerico
		Dim subTotalIvaMueblesBruto As Double = modelTotalBruto + ivaMueblesBruto
		Dim subTotalIvaMueblesNeto As Double = modelTotalNeto + ivaMueblesNeto
		Dim totalMuebles As Double = subTotalIvaMueblesBruto + subTotalIvaMueblesNeto
		row = Me._TableTotal.AddRow()
		row.Cells(0).Borders.Visible = False
		row.Cells(0).AddParagraph("IVA (" + CStr(GlobalesVariables.GIVA) + "%)")
		row.Cells(0).Format.Font.Bold = True
		row.Cells(0).Format.Alignment = ParagraphAlignment.Right
		row.Cells(0).MergeRight = 7
		row.Cells(8).AddParagraph(ivaMueblesBruto.ToString("0.00") + " €")
		row.Cells(9).AddParagraph(ivaMueblesNeto.ToString("0.00") + " €")

		' Separador
		row = Me._TableTotal.AddRow()
		row.Borders.Visible = False

		' Subtotal con Iva

		row = Me._TableTotal.AddRow()
		row.Cells(0).Borders.Visible = False
		row.Cells(0).AddParagraph("Subtotal con IVA (" + CStr(GlobalesVariables.GIVA) + "%)")
		row.Cells(0).Format.Font.Bold = True
		row.Cells(0).Format.Alignment = ParagraphAlignment.Right
		row.Cells(0).MergeRight = 7
		row.Cells(8).AddParagraph(subTotalIvaMueblesBruto.ToString("0.00") + " €")
		row.Cells(9).AddParagraph(subTotalIvaMueblesNeto.ToString("0.00") + " €")

		' Totales
		row = Me._TableTotal.AddRow()
		row.Cells(0).Borders.Visible = False
		row.Cells(0).AddParagraph("TOTAL MOBILIARIO")
		row.Cells(0).Format.Font.Bold = True
		row.Cells(0).Format.Alignment = ParagraphAlignment.Right
		row.Cells(0).MergeRight = 7
		row.Cells(9).Format.Font.Bold = True
		row.Cells(9).AddParagraph(totalMuebles.ToString("0.00") + " €")


		' Separador
		row = Me._TableTotal.AddRow()
		row.Borders.Visible = False

		row = Me._TableTotal.AddRow()
		row.Cells(0).Borders.Visible = False
		row.Cells(0).AddParagraph("INSTALACION/TRANSPORTE")
		row.Cells(0).Format.Font.Bold = True
		row.Cells(0).Format.Alignment = ParagraphAlignment.Right
		row.Cells(0).MergeRight = 7
		' Installation goes in the gross column and transport in the net column; both come from
		' globals, not from the scene.
		row.Cells(8).AddParagraph(GlobalesVariables.GInstalacion.ToString("0.00") + " €")
		row.Cells(9).AddParagraph(GlobalesVariables.GTransporte.ToString("0.00") + " €")


		' For example, installation 100 and transport 50 at 21% give 121 + 60.5 = 181.5 for
		' instTrans; with the figures above, TOTAL PRESUPUESTO is 1452 + 181.5 = 1633.50.
		Dim ivaInstalacion As Double = GlobalesVariables.GInstalacion * ivaGenerico
		Dim ivaTransporte As Double = GlobalesVariables.GTransporte * ivaGenerico
		Dim instTrans As Double = GlobalesVariables.GInstalacion + ivaInstalacion + (GlobalesVariables.GTransporte + ivaTransporte)
		row = Me._TableTotal.AddRow()
		row.Cells(0).Borders.Visible = False
		row.Cells(0).AddParagraph("IVA complementos (" + CStr(GlobalesVariables.GIVA) + "%)")
		row.Cells(0).Format.Font.Bold = True
		row.Cells(0).Format.Alignment = ParagraphAlignment.Right
		row.Cells(0).MergeRight = 7
		row.Cells(8).AddParagraph(ivaInstalacion.ToString("0.00") + " €")
		row.Cells(9).AddParagraph(ivaTransporte.ToString("0.00") + " €")

		' Subtotal con Iva

		row = Me._TableTotal.AddRow()
		row.Cells(0).Borders.Visible = False
		row.Cells(0).AddParagraph("Subtotal complementos con IVA (" + CStr(GlobalesVariables.GIVA) + "%)")
		row.Cells(0).Format.Font.Bold = True
		row.Cells(0).Format.Alignment = ParagraphAlignment.Right
		row.Cells(0).MergeRight = 7
		row.Cells(8).AddParagraph((GlobalesVariables.GInstalacion + ivaInstalacion).ToString("0.00") + " €")
		row.Cells(9).AddParagraph((GlobalesVariables.GTransporte + ivaTransporte).ToString("0.00") + " €")

		' Separador
		row = Me._TableTotal.AddRow()
		row.Borders.Visible = False

		' Totales
		row = Me._TableTotal.AddRow()
		row.Cells(0).Borders.Visible = False
		row.Cells(0).AddParagraph("TOTAL PRESUPUESTO")
		row.Cells(0).Format.Font.Bold = True
		row.Cells(0).Format.Alignment = ParagraphAlignment.Right
		row.Cells(0).MergeRight = 7
		row.Cells(9).Format.Font.Bold = True
		row.Cells(9).Format.Font.Size = 9
		row.Cells(9).AddParagraph((totalMuebles + instTrans).ToString("0.00") + " €")

		' The file name is ExecutablePath + "Orders" + prefix + scene reference + ".pdf", for
		' example "...Orders\Pre_Cocina1.pdf". ExecutablePath is joined by plain concatenation, so
		' it must end with a path separator.
		Dim tipoPDF = ""
		If (_TipoPrePed = "PRESUPUESTO") Then
			tipoPDF = "\Pre_"
		Else
			tipoPDF = "\Ped_"
		End If

		' The image subreport gets a single list built from GeneraImagenes.ListaImagenes.
		' GeneraXsdParaInforme is called before the InfoSubReport that points at
		' presupuestoimagenes.xsd is built.
		Dim ldocImagenes As New List(Of IEnumerable(Of IObjectable))
		ldocImagenes.Add(GeneraImagenes.ListaImagenes.ToList())

		ListaImagenesInforme.GeneraXsdParaInforme()

		Dim isrp As New InfoSubReport({"ItemsImagenes"}, GlobalesVariables.ExecutablePath() + "presupuestoimagenes.xsd", InfoSubReport.GeneraListaCamposSubInformeImagenes(), ldocImagenes, Nothing, 0)

		Dim listaSubreports As New List(Of InfoSubReport)
		listaSubreports.Add(isrp)

		' Added only after all three loops, so the report list holds furniture, subitem, accessory
		' and appliance lines in the order they appear in the PDF.
		ldoc.Add(items)

		' The Catch only rethrows, so any failure in building the helper or loading its parameters
		' reaches CreateDocument's caller. If AddParametrosHelper fails, _CrystalReportHelper is
		' already assigned but only partly configured.
		Try
			_CrystalReportHelper = New CrystalReportHelper({"ItemsPresupuesto"}, GlobalesVariables.ExecutablePath() + "rptPresupuesto.rpt",
																				 GlobalesVariables.ExecutablePath() + "Orders" + tipoPDF + GlobalesVariables.GReferenciaScene + ".pdf",
																				 GlobalesVariables.ExecutablePath() + "itemsPresupuesto.xsd",
																				 Me.GeneraListaCampos(), ldoc, listaSubreports)


			' Arguments follow AddParametrosHelper's parameter order. The scene reference is
			' passed for both Referencia1 and Referencia2, and the last argument is True only when
			' the type is exactly "PEDIDO".
			Me.AddParametrosHelper(modelName,
					modelFrenteCode + " " + modelFrenteName,
					rectificadoCaraVistaName,
					modelColorCarcasaInteriorCode + " " + modelColorCarcasaInteriorName,
					modelEncimeraCode + " " + modelEncimeraName,
					modelCornisaCode + " " + modelCornisaName,
					modelTapaluzCode + " " + modelTapaluzName,
					modelPriceColumn,
					modelAlturaZocaloName,
					rectificadoCaraOculta + " " + rectificadoCaraOcultaName,
					modelZocaloCode + " " + modelZocaloName,
					modelEncimeraCantosCode + " " + modelEncimeraCantosName,
					modelCristalCode + " " + modelCristalName,
					modelCascoDecorativoCode + " " + modelCascoDecorativoName,
					GlobalesVariables.GReferenciaScene,
					GlobalesVariables.GReferenciaScene,
					GlobalesVariables.GImagenLogo,
					GlobalesVariables.GImagenFromScene,
					storeCompany,
					storeAddress1,
					storeAddress2,
					storeAddress3,
					storeZipCode,
					storeCity,
					storeIntracommunityVATNumber,
					storeEmail,
					GlobalesVariables.GIVA,
					GlobalesVariables.GInstalacion, GlobalesVariables.GTransporte, Me._TipoPrePed = "PEDIDO")


		Catch ex As Exception
			Throw
		End Try

	End Sub

	''' <summary>
	''' Returns one dictionary, mapping field names to .NET type names, for the single
	''' ItemsPresupuesto table the helper receives; each table in ldoc needs a matching dictionary
	''' at the same index.
	''' </summary>
	Private Function GeneraListaCampos() As List(Of Dictionary(Of String, String))
		Dim listaCampos As New List(Of Dictionary(Of String, String))

		Dim camposDictionary As New Dictionary(Of String, String)
		camposDictionary.Add("Posicion", "System.Int32")
		camposDictionary.Add("Cantidad", "System.Double")
		camposDictionary.Add("Referencia", "System.String")
		camposDictionary.Add("NumeroTipo", "System.String")
		camposDictionary.Add("Apertura", "System.String")
		camposDictionary.Add("Ancho", "System.String")
		camposDictionary.Add("Descripcion", "System.String")
		camposDictionary.Add("Bruto", "System.Double")
		camposDictionary.Add("Neto", "System.Double")
		camposDictionary.Add("Clase", "System.String")

		listaCampos.Add(camposDictionary)

		Return listaCampos
	End Function


	''' <summary>
	''' Must run after _CrystalReportHelper has been assigned. It converts the stored volume, then
	''' registers every named parameter on the helper, including discounts read from globals and the
	''' document type as the title.
	''' </summary>
	Private Sub AddParametrosHelper(ByVal programa As String,
							 ByVal numeroFrente As String,
							 ByVal perforacion As String,
							 ByVal colorCarcasa As String,
							 ByVal encimera As String,
							 ByVal cornisa As String,
							 ByVal tapaluz As String,
							 ByVal grupo As String,
							 ByVal alturaZocalo As String,
							 ByVal tirador As String,
							 ByVal zocalo As String,
							 ByVal encimeraCantos As String,
							 ByVal cristal As String,
							 ByVal cascoDecorativo As String,
							 ByVal referencia1 As String,
							 ByVal referencia2 As String,
							 ByVal imagenLogo As String,
							 ByVal imagenDisenyo As String,
							 ByVal nombreTienda As String,
							 ByVal direccion1 As String,
							 ByVal direccion2 As String,
							 ByVal direccion3 As String,
							 ByVal codigoPostal As String,
							 ByVal ciudad As String,
							 ByVal cif As String,
							 ByVal email As String,
							 ByVal ivaGenerico As Double,
							 ByVal gastosInstalacion As Double,
							 ByVal gastosTransporte As Double,
							 ByVal imprimirDetalladoVistas As Boolean)
		Dim descuentoBruto As Double = GlobalesVariables.GDescuentoMueblesTexto
		Dim descuentoNeto As Double = GlobalesVariables.GDescuentoAccesoriosTexto
		Dim descuentoEle As Double = GlobalesVariables.GDescuentoElectroTexto

		' When the scene's bounding height text contains "cm", the volume is divided by 10^6,
		' otherwise by 10^9; for example, 2,500,000 becomes 2.5 or 0.0025.
		If (_Appli IsNot Nothing) Then
			' Obtenemos el volumen y los ajustes del kcd
			Dim boundingVolHeight As String = _Appli.Scene.SceneGetInfo(KD.SDK.SceneEnum.SceneInfo.InfoBoundingVolHeight)
			If (boundingVolHeight.Contains("cm")) Then
				_Volumen = _Volumen / 10 ^ 6
			Else
				_Volumen = _Volumen / 10 ^ 9
			End If
		Else
			' Without an application object the volume is 0, and the percentage increment applied
			' next leaves it at 0.
			_Volumen = 0.0
		End If

		' Aplicamos un incremento al volumen
		_Volumen = (1 + GlobalesVariables.GIncrementoVolumen / 100) * _Volumen

		' Header values from the finishes table; each is the same "code name" text shown in the
		' PDF.
		Me._CrystalReportHelper.AddParameters("Programa", programa)
		Me._CrystalReportHelper.AddParameters("NumeroFrente", numeroFrente)
		Me._CrystalReportHelper.AddParameters("Perforacion", perforacion)
		Me._CrystalReportHelper.AddParameters("ColorCarcasa", colorCarcasa)
		Me._CrystalReportHelper.AddParameters("Encimera", encimera)
		Me._CrystalReportHelper.AddParameters("Cornisa", cornisa)
		Me._CrystalReportHelper.AddParameters("Tapaluz", tapaluz)
		Me._CrystalReportHelper.AddParameters("Grupo", grupo)
		Me._CrystalReportHelper.AddParameters("AlturaZocalo", alturaZocalo)
		Me._CrystalReportHelper.AddParameters("Tirador", tirador)
		Me._CrystalReportHelper.AddParameters("Zocalo", zocalo)
		Me._CrystalReportHelper.AddParameters("EncimeraCantos", encimeraCantos)
		Me._CrystalReportHelper.AddParameters("Cristal", cristal)
		Me._CrystalReportHelper.AddParameters("CascoDecorativo", cascoDecorativo)
		Me._CrystalReportHelper.AddParameters("Referencia1", referencia1)
		Me._CrystalReportHelper.AddParameters("Referencia2", referencia2)
		Me._CrystalReportHelper.AddParameters("ImagenLogo", imagenLogo)
		Me._CrystalReportHelper.AddParameters("ImagenDisenyo", imagenDisenyo)

		' Store data from the setup Site, passed exactly as printed in the address frame.
		Me._CrystalReportHelper.AddParameters("NombreTienda", nombreTienda)
		Me._CrystalReportHelper.AddParameters("Direccion1", direccion1)
		Me._CrystalReportHelper.AddParameters("Direccion2", direccion2)
		Me._CrystalReportHelper.AddParameters("Direccion3", direccion3)
		Me._CrystalReportHelper.AddParameters("CodigoPostal", codigoPostal)
		Me._CrystalReportHelper.AddParameters("Ciudad", ciudad)
		Me._CrystalReportHelper.AddParameters("Cif", cif)
		Me._CrystalReportHelper.AddParameters("Email", email)
		Me._CrystalReportHelper.AddParameters("IVAGenerico", ivaGenerico)
		Me._CrystalReportHelper.AddParameters("GastosInstalacion", gastosInstalacion)
		Me._CrystalReportHelper.AddParameters("GastosTransporte", gastosTransporte)


		' Each discount global feeds more than one parameter: the furniture value goes to
		' DescuentoBruto and DescuentoMuebles, the appliance value to DescuentoPlanificacion,
		' DescuentoBasicoBruto and DescuentoElectro, and the accessory value to DescuentoNeto and
		' DescuentoAccesorios.
		Me._CrystalReportHelper.AddParameters("DescuentoBruto", descuentoBruto)
		Me._CrystalReportHelper.AddParameters("DescuentoPlanificacion", descuentoEle)
		Me._CrystalReportHelper.AddParameters("DescuentoBasicoBruto", descuentoEle)
		Me._CrystalReportHelper.AddParameters("DescuentoNeto", descuentoNeto)


		' The title is the raw type string given to the constructor, for example "PRESUPUESTO".
		Me._CrystalReportHelper.AddParameters("Titulo", Me._TipoPrePed)

		Me._CrystalReportHelper.AddParameters("AplicarDescuentoModelos", GlobalesVariables.GModelForDiscount)
		Me._CrystalReportHelper.AddParameters("ImprimirVistas", imprimirDetalladoVistas)
		Me._CrystalReportHelper.AddParameters("EquivalenciaMoneda", GlobalesVariables.GEquivalenciaMoneda)
		Me._CrystalReportHelper.AddParameters("DescuentoMuebles", descuentoBruto)
		Me._CrystalReportHelper.AddParameters("DescuentoElectro", descuentoEle)
		Me._CrystalReportHelper.AddParameters("DescuentoAccesorios", descuentoNeto)

		' By now _Volumen has been rescaled and raised by GIncrementoVolumen percent; for example,
		' 2.5 with an increment of 10 becomes 2.75.
		Me._CrystalReportHelper.AddParameters("Volumen", Me._Volumen)

	End Sub


End Class
