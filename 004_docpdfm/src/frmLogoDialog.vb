''' <summary>
''' Aviso que se muestra antes de elegir el logo (cuando MostrarMensajeLogo es "Si").
''' </summary>
Public Class frmLogoDialog
    Inherits Form

    Friend WithEvents lAviso As New Label
    Friend WithEvents btnAceptar As New Button

    Public Sub New()
        Text = "Logo"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(360, 110)
        lAviso.SetBounds(12, 12, 336, 50)
        lAviso.Text = "El logo elegido se copiará en la carpeta del programa y se usará en los presupuestos y pedidos."
        btnAceptar.SetBounds(273, 72, 75, 25)
        btnAceptar.Text = "Aceptar"
        ' DialogResult OK closes the dialog when the button is clicked, and AcceptButton makes
        ' Enter do the same; closing from the title bar returns Cancel instead.
        btnAceptar.DialogResult = DialogResult.OK
        AcceptButton = btnAceptar
        Controls.AddRange({lAviso, btnAceptar})
    End Sub

End Class
