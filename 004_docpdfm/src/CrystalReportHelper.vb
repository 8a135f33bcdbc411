' Builds a DataTable with one column per entry of a column-name to type-name map and writes that
' table's schema as XSD to a given path. It then fills the table with one row per data object,
' binds it to a Crystal Reports document loaded from disk, sets the named parameters and exports
' the report to PDF. Parameters are read only inside the Load methods, so AddParameters calls must
' come before them. Each sub-report gets its own table from a second helper built for it, which
' runs the same schema and fill steps.
Imports CrystalDecisions.CrystalReports.Engine, CrystalDecisions.Shared

Public Class CrystalReportHelper
    Private _RptPath As String
    Private _ExportPath As String
    Private _XsdPath As String
    Private _DataName As String
    Private _ListaParametrosHelper As New Dictionary(Of String, Object)
    Private _ListaXsd As New Dictionary(Of String, Type)
    Private _ListaData As List(Of QuaneRixCR.CrystalReportsAsistant.IObjectable)
    Private _Dt As DataTable
    Private _SubInformes As New List(Of QuaneRixCR.CrystalReportsAsistant.InfoSubReport)


    ''' <summary>
    ''' Each type name is resolved with Type.GetType, so it must name a type reachable from here,
    ''' for example "System.String". A Nothing map makes the loop throw.
    ''' </summary>
    Sub New(ByVal dataName As String, ByVal rptPath As String, ByVal exportPath As String, ByVal xsdPath As String, ByVal listaXsd As Dictionary(Of String, String), ByVal listaDatos As IEnumerable(Of QuaneRixCR.CrystalReportsAsistant.IObjectable))
        _RptPath = rptPath
        _ExportPath = exportPath
        ' Any IEnumerable is taken, as a list of its own; Nothing stays Nothing.
        _ListaData = If(listaDatos Is Nothing, Nothing, listaDatos.ToList())
        _DataName = dataName
        _XsdPath = xsdPath

        For Each pair As KeyValuePair(Of String, String) In listaXsd
            _ListaXsd.Add(pair.Key, Type.GetType(pair.Value))
        Next
    End Sub

    ''' <summary>
    ''' One report table (the first of each list) with its sub-reports.
    ''' </summary>
    Sub New(ByVal dataNames As String(), ByVal rptPath As String, ByVal exportPath As String, ByVal xsdPath As String, ByVal listasXsd As List(Of Dictionary(Of String, String)), ByVal listasDatos As List(Of IEnumerable(Of QuaneRixCR.CrystalReportsAsistant.IObjectable)), ByVal subInformes As List(Of QuaneRixCR.CrystalReportsAsistant.InfoSubReport))
        ' Me.New has to be the first statement. The sub-report list replaces the empty default
        ' only when it is not Nothing. Empty dataNames, listasXsd or listasDatos lists throw
        ' before anything is stored.
        Me.New(dataNames(0), rptPath, exportPath, xsdPath, listasXsd(0), listasDatos(0))
        If subInformes IsNot Nothing Then _SubInformes = subInformes
    End Sub

    Public Sub AddParameters(ByVal nombre As String, ByVal valor As Object)
        ' Dictionary.Add throws ArgumentException when the same parameter name is added twice, so
        ' each name can be set only once per helper.
        _ListaParametrosHelper.Add(nombre, valor)
    End Sub

    Public Sub LoadReportFromDataTable()
        ' The document is released once exported, or when it fails.
        Using Rpt As New ReportDocument()
        Try
            Rpt.Load(_RptPath)

            ' Every load rewrites the schema file at _XsdPath as a side effect. The table is kept
            ' in _Dt after the document is disposed.
            _Dt = XsdGenerate()

            FillDataTable(_Dt)

            Rpt.SetDataSource(_Dt)

            ' ParametrosInforme builds fresh fields on each call. CurrentValues(0) is the single
            ' discrete value that CrearParametro put there.
            For Each p As ParameterField In ParametrosInforme()
                Rpt.SetParameterValue(p.Name, p.CurrentValues(0))
            Next

            Rpt.ExportToDisk(ExportFormatType.PortableDocFormat, _ExportPath)

        Catch ex As Exception


            ' A bare Throw rethrows with the original stack trace, and Using still disposes the
            ' document.
            Throw
        End Try
        End Using
    End Sub

    ''' <summary>
    ''' Like LoadReportFromDataTable, and each sub-report gets its table (and schema) the same way.
    ''' </summary>
    Public Sub LoadReportFromDataTableWithSubReports(ByVal exportar As Boolean)
        Using Rpt As New ReportDocument()
        Rpt.Load(_RptPath)
        _Dt = XsdGenerate()
        FillDataTable(_Dt)
        Rpt.SetDataSource(_Dt)

        For Each subInforme As QuaneRixCR.CrystalReportsAsistant.InfoSubReport In _SubInformes
            ' The sub helper only builds and fills a table, so its report and export paths are
            ' Nothing. It takes the first table name, field map and data list of the sub-report,
            ' and its schema goes to the sub-report's own XSD path.
            Dim subHelper As New CrystalReportHelper(subInforme.Tablas(0), Nothing, Nothing, subInforme.RutaXsd, subInforme.ListaCampos(0), subInforme.ListaDatos(0))
            Dim dtSub As DataTable = subHelper.XsdGenerate()
            subHelper.FillDataTable(dtSub)
            ' With no name, the sub-report is looked up by its position in the main document
            ' instead.
            If String.IsNullOrEmpty(subInforme.Nombre) Then
                Rpt.Subreports(subInforme.Indice).SetDataSource(dtSub)
            Else
                Rpt.Subreports(subInforme.Nombre).SetDataSource(dtSub)
            End If
        Next

        For Each p As ParameterField In ParametrosInforme()
            Rpt.SetParameterValue(p.Name, p.CurrentValues(0))
        Next

        ' When exportar is False, the document is loaded and bound but then disposed at End Using
        ' with no output.
        If exportar Then Rpt.ExportToDisk(ExportFormatType.PortableDocFormat, _ExportPath)
        End Using
    End Sub

    Private Function ParametrosInforme() As ParameterFields
        Dim paramFields As New ParameterFields

        For Each pair As KeyValuePair(Of String, Object) In _ListaParametrosHelper
            paramFields.Add(CrearParametro(pair.Key, pair.Value))
        Next

        Return paramFields
    End Function

    Private Function CrearParametro(ByVal nombre As String, ByVal valor As Object) As ParameterField
        Dim paramField As ParameterField = New ParameterField
        paramField.ParameterFieldName = nombre
        Dim paramDiscrete1 As ParameterDiscreteValue = New ParameterDiscreteValue
        paramDiscrete1.Value = valor
        paramField.CurrentValues.Add(paramDiscrete1)
        Return paramField
    End Function

    Private Function XsdGenerate() As DataTable
        ' Crea xsd del dataTable
        Dim dt As DataTable = ItemDataTable()
        ' WriteXmlSchema belongs to DataSet, so the table is wrapped in one just to write its
        ' schema. The same table is then returned for binding.
        Dim dsXsd As New DataSet
        dsXsd.Tables.Add(dt)
        dsXsd.WriteXmlSchema(_XsdPath)

        Return dt
    End Function

    Private Function ItemDataTable() As DataTable
        Dim dt As New DataTable
        dt.TableName = _DataName
        For Each pair As KeyValuePair(Of String, Type) In _ListaXsd
            dt.Columns.Add(pair.Key, pair.Value)
        Next
        Return dt
    End Function



    Private Sub FillDataTable(ByVal dt As DataTable)
        If Not _ListaData Is Nothing Then
            For Each itemData As QuaneRixCR.CrystalReportsAsistant.IObjectable In _ListaData
                ' DataRowCollection.Add(Object()) fills columns by position. The array from
                ' ToObjectArray must therefore follow the column order of the field map, value for
                ' value.
                dt.Rows.Add(itemData.ToObjectArray)
            Next
        End If
    End Sub

End Class
