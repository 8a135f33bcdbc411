Imports docpdfm.Utils

''' <summary>
''' Cambio de la contraseña de configuración: se guarda cifrada en [DocPdfInternal] ClaveIni. Pide
''' antes la contraseña actual, que se acepta como al desbloquear las pestañas de frmMain.
''' </summary>
Public Class frmChangePassword
    Inherits Form

    Friend WithEvents lActual As New Label
    Friend WithEvents tbActual As New TextBox
    Friend WithEvents lNueva As New Label
    Friend WithEvents tbNueva As New TextBox
    Friend WithEvents lRepetir As New Label
    Friend WithEvents tbRepetir As New TextBox
    Friend WithEvents btnAceptar As New Button
    Friend WithEvents btnCancelar As New Button

    Public Sub New()
        Text = "Cambiar contraseña"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(300, 150)
        lActual.SetBounds(12, 15, 110, 20)
        lActual.Text = "Contraseña actual:"
        tbActual.SetBounds(128, 12, 160, 20)
        tbActual.UseSystemPasswordChar = True
        lNueva.SetBounds(12, 45, 110, 20)
        lNueva.Text = "Nueva contraseña:"
        tbNueva.SetBounds(128, 42, 160, 20)
        tbNueva.UseSystemPasswordChar = True
        lRepetir.SetBounds(12, 75, 110, 20)
        lRepetir.Text = "Repetir contraseña:"
        tbRepetir.SetBounds(128, 72, 160, 20)
        tbRepetir.UseSystemPasswordChar = True
        btnAceptar.SetBounds(132, 112, 75, 25)
        btnAceptar.Text = "Aceptar"
        btnCancelar.SetBounds(213, 112, 75, 25)
        btnCancelar.Text = "Cancelar"
        ' Cancelar closes the modal by itself with DialogResult.Cancel; btnAceptar has no
        ' DialogResult, so after a rejected attempt the dialog stays open and only its handler
        ' closes it.
        btnCancelar.DialogResult = DialogResult.Cancel
        ' Enter runs btnAceptar_Click and Escape presses Cancelar.
        AcceptButton = btnAceptar
        CancelButton = btnCancelar
        Controls.AddRange({lActual, tbActual, lNueva, tbNueva, lRepetir, tbRepetir, btnAceptar, btnCancelar})
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim ini As New IniFile(GlobalesVariables.GIniFile)
        ' Read gives "" when the ini, the section or the key is missing, and then claveActual
        ' stays Nothing.
        Dim claveIni As String = ini.Read("ClaveIni", "DocPdfInternal")
        Dim claveActual As String = Nothing
        If Not String.IsNullOrEmpty(claveIni) Then claveActual = CType(ini.Wrapper, Simple3Des).DecryptData(claveIni)
        ' CompareTo(Nothing) returns 1 for any text, so with no stored password only the second
        ' comparison can accept; Or evaluates both sides.
        If Not (tbActual.Text.CompareTo(claveActual) = 0 Or tbActual.Text.CompareTo("<MASTER_PASSWORD>") = 0) Then
            MessageBox.Show("CONTRASEÑA incorrecta")
        ElseIf tbNueva.Text = "" Then
            MessageBox.Show("El campo CONTRASEÑA se encuentra vacío")
        ElseIf tbNueva.Text <> tbRepetir.Text Then
            MessageBox.Show("Las contraseñas no coinciden")
        Else
            ' Write creates the file and the section when missing; the stored value is the Base64
            ' from EncryptData, which Read returns whole even when it ends in "=" padding.
            ini.Write("ClaveIni", CType(ini.Wrapper, Simple3Des).EncryptData(tbNueva.Text), "DocPdfInternal")
            ' Setting DialogResult before Close makes the caller's ShowDialog return OK.
            DialogResult = DialogResult.OK
            Close()
        End If
    End Sub

End Class
