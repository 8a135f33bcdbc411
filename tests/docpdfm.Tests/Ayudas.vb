Imports System.Reflection
Imports docpdfm

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Cierra los diálogos modales que abre el programa mientras dura una prueba: anota el texto de
''' cada MessageBox y lo acepta, elige Fichero en los diálogos de fichero y pasa los demás
''' formularios a Responde (o pulsa su botón de aceptar).
''' </summary>
Public Class Dialogos
    Implements IDisposable

    Public ReadOnly Mensajes As New List(Of String)
    Public ReadOnly Formularios As New List(Of String)
    Public Fichero As String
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
            f.Controls.OfType(Of Button).First().PerformClick()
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
