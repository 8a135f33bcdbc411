Imports System.Reflection
Imports docpdfm

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Cierra los diálogos modales que abre el programa mientras dura una prueba: anota el texto de
''' cada MessageBox y lo acepta (o lo cancela, con CancelaMensajes), elige Fichero en los diálogos de fichero y pasa los demás
''' formularios a Responde (o pulsa su botón de aceptar).
''' </summary>
Public Class Dialogos
    Implements IDisposable

    Public ReadOnly Mensajes As New List(Of String)
    Public ReadOnly Formularios As New List(Of String)
    Public Fichero As String
    Public CancelaMensajes As Boolean
    Public Responde As Action(Of Form)

    Private ReadOnly _Atendidos As New HashSet(Of Form)
    Private ReadOnly _Vistos As New Dictionary(Of Form, DateTime)
    Private WithEvents _Timer As New Timer With {.Interval = 100}

    Public Sub New()
        _Timer.Start()
    End Sub

    Private Sub Tick(sender As Object, e As EventArgs) Handles _Timer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            ' Each dialog is answered once, from the message loop, so that a dialog that opens
            ' another one leaves the timer free to answer that one too.
            If Not f.Modal OrElse Not f.Visible Then Continue For
            ' The file dialog is answered after a second of its own: until then it is still
            ' drawing the folder's thumbnails, and closing it meanwhile blocks.
            If f.GetType().Name = "DialogForm" AndAlso Not _Vistos.ContainsKey(f) Then _Vistos(f) = DateTime.Now
            If f.GetType().Name = "DialogForm" AndAlso DateTime.Now - _Vistos(f) < TimeSpan.FromSeconds(1) Then Continue For
            If _Atendidos.Add(f) Then f.BeginInvoke(New Action(Of Form)(AddressOf Atiende), f)
        Next
    End Sub

    Private Sub Atiende(ByVal f As Form)
        Dim tipo As String = f.GetType().Name
        If tipo = "MessageBoxForm" Then
            Mensajes.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
            f.Controls.OfType(Of Button).First(Function(b) Not CancelaMensajes OrElse b.Text = "Cancel").PerformClick()
        ElseIf tipo = "DialogForm" Then
            Formularios.Add(tipo)
            For Each combo In f.Controls.OfType(Of ComboBox).Where(Function(c) c.GetType() Is GetType(ComboBox))
                combo.Text = Fichero
            Next
            f.Controls.OfType(Of Button).First(Function(b) b.Text = "Open").PerformClick()
        Else
            Formularios.Add(tipo)
            If Responde IsNot Nothing Then Responde(f) Else CType(f.AcceptButton, Button).PerformClick()
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _Timer.Stop()
        _Timer.Dispose()
    End Sub
End Class

Public Module Programa

    ''' <summary>
    ''' Deja en la carpeta del programa lo que el programa trae (ini por defecto y logo) y apunta
    ''' GIniFile a una copia nueva del ini.
    ''' </summary>
    Public Function PreparaIni(Optional ByVal claves As String = "") As String
        Dim origen As String = AppDomain.CurrentDomain.BaseDirectory
        For Each fichero In {"logopdf.jpg", "docpdfm.ini"}
            If Path.Combine(origen, fichero) <> GlobalesVariables.ExecutablePath + fichero Then File.Copy(Path.Combine(origen, fichero), GlobalesVariables.ExecutablePath + fichero, True)
        Next
        Dim ini As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".ini")
        File.Copy(Path.Combine(origen, "docpdfm.ini"), ini)
        GlobalesVariables.GIniFile = ini
        Return ini
    End Function

    Public Function Ctrl(Of T As Control)(ByVal frm As Form, ByVal nombre As String) As T
        Return CType(frm.Controls.Find(nombre, True)(0), T)
    End Function

    ''' <summary>
    ''' Pulsa el botón con la pestaña que lo contiene seleccionada, como lo haría el usuario.
    ''' </summary>
    Public Sub Pulsa(ByVal frm As Form, ByVal pestana As String, ByVal boton As String)
        Ctrl(Of TabControl)(frm, "tcFuncionalidades").SelectedTab = Ctrl(Of TabPage)(frm, pestana)
        Ctrl(Of Button)(frm, boton).PerformClick()
    End Sub

End Module

Public Module Informe

    ''' <summary>
    ''' Copia la escena de ejemplo a una carpeta nueva, con su setup, y la deja como la escena del
    ''' programa (GxmlFromScene, GImagenFromScene).
    ''' </summary>
    Public Function PreparaEscena(Optional ByVal cambia As Func(Of String, String) = Nothing) As String
        Dim datos As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data")
        Dim dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(dir)
        File.Copy(Path.Combine(datos, "setup.xml"), Path.Combine(dir, "setup.xml"))
        Dim escena As String = File.ReadAllText(Path.Combine(datos, "scene.xml")).Replace("examples/data/setup.xml", Path.Combine(dir, "setup.xml"))
        If cambia IsNot Nothing Then escena = cambia(escena)
        GlobalesVariables.GxmlFromScene = Path.Combine(dir, "scene.xml")
        File.WriteAllText(GlobalesVariables.GxmlFromScene, escena)
        GlobalesVariables.GImagenFromScene = Path.Combine(datos, "design.png")
        Return GlobalesVariables.GxmlFromScene
    End Function

    ''' <summary>
    ''' Las líneas de texto del PDF que escribe el motor de informes (una por parámetro o fila).
    ''' </summary>
    Public Function Lineas(ByVal pdf As String) As List(Of String)
        Dim resultado As New List(Of String)
        Dim documento = PdfSharpCore.Pdf.IO.PdfReader.Open(pdf, PdfSharpCore.Pdf.IO.PdfDocumentOpenMode.ReadOnly)
        For Each pagina In documento.Pages
            Textos(PdfSharpCore.Pdf.Content.ContentReader.ReadContent(pagina), resultado)
        Next
        Return resultado
    End Function

    Private Sub Textos(ByVal objetos As PdfSharpCore.Pdf.Content.Objects.CSequence, ByVal lineas As List(Of String))
        For Each objeto In objetos
            Dim op = TryCast(objeto, PdfSharpCore.Pdf.Content.Objects.COperator)
            If op IsNot Nothing AndAlso op.OpCode.Name = "Tj" Then
                lineas.Add(CType(op.Operands(0), PdfSharpCore.Pdf.Content.Objects.CString).Value)
            ElseIf TypeOf objeto Is PdfSharpCore.Pdf.Content.Objects.CSequence Then
                Textos(CType(objeto, PdfSharpCore.Pdf.Content.Objects.CSequence), lineas)
            End If
        Next
    End Sub

    Public Function Parametro(ByVal lineas As List(Of String), ByVal nombre As String) As String
        Dim linea = lineas.Single(Function(l) l.StartsWith("Parámetro " + nombre + " = "))
        Return linea.Substring(("Parámetro " + nombre + " = ").Length)
    End Function

    Public Function Filas(ByVal lineas As List(Of String), ByVal tabla As String) As List(Of String())
        Return lineas.Where(Function(l) l.StartsWith("Fila " + tabla + ": ")).Select(Function(l) l.Substring(("Fila " + tabla + ": ").Length).Split({" | "}, StringSplitOptions.None)).ToList()
    End Function

End Module
