Imports docpdfm
Imports docpdfm.Utils

''' <summary>
''' xUnit tests that drive frmMain through its own controls and check the results in three places:
''' the ini file read back through IniFile, the shared GlobalesVariables, and the dialogs recorded
''' by Dialogos. Every test starts from PreparaIni, opens the form inside Using and calls Show
''' before touching any control. The ini file, GlobalesVariables and the files under ExecutablePath
''' are shared across tests. Tests that save configuration first unlock the tab with Desbloquea,
''' after Show, because the password is written to the ini file and then entered on the form.
''' </summary>
Public Class VentanaTests

    ''' <summary>
    ''' Encrypts with the Wrapper of an IniFile built on an empty path, so a stored or compared
    ''' ClaveIni is in the same form the form itself writes; CType throws InvalidCastException if
    ''' Wrapper is not a Simple3Des.
    ''' </summary>
    Private Shared Function Cifra(ByVal clave As String) As String
        Return CType(New IniFile("").Wrapper, Simple3Des).EncryptData(clave)
    End Function

    <Fact>
    Public Sub AbreConLaConfiguracionGuardada()
        Dim ini = PreparaIni()
        Using frm As New frmMain()
            frm.Show()
            ' These expected values are the ones the file from PreparaIni must hold, and loading
            ' must also set GMargenMuebles and make sure the Orders folder exists.
            Assert.Equal("30", Ctrl(Of TextBox)(frm, "tbMargenMuebles").Text)
            Assert.Equal("21", Ctrl(Of TextBox)(frm, "tbIVA").Text)
            Assert.NotNull(Ctrl(Of PictureBox)(frm, "pbLogo").Image)
            Assert.Equal(GlobalesVariables.ExecutablePath + "logopdf.jpg", GlobalesVariables.GImagenLogo)
            Assert.True(Directory.Exists(GlobalesVariables.ExecutablePath + "Orders"))
            Assert.Equal(30.0, GlobalesVariables.GMargenMuebles)
        End Using
    End Sub

    <Fact>
    Public Sub SinIncrementoDeVolumenGuardaDiez()
        Dim ini = PreparaIni()
        ' Empties IncrementoVolumen so that loading has to write the default 10 back to the file.
        File.WriteAllText(ini, File.ReadAllText(ini).Replace("IncrementoVolumen=10", "IncrementoVolumen="))
        Using frm As New frmMain()
            frm.Show()
            Assert.Equal("10", New IniFile(ini).Read("IncrementoVolumen", "DocPdfMexConfig"))
        End Using
    End Sub

    <Fact>
    Public Sub LaContrasenaDesbloqueaLasPestanas()
        Dim ini = PreparaIni()
        Call New IniFile(ini).Write("ClaveIni", Cifra("secreta"), "DocPdfInternal")
        Using frm As New frmMain(), dialogos As New Dialogos()
            frm.Show()
            Pulsa(frm, "tpConfiguracionPedido", "btnAceptarPassPed")
            Ctrl(Of TextBox)(frm, "tbPasswordPed").Text = "otra"
            Pulsa(frm, "tpConfiguracionPedido", "btnAceptarPassPed")
            Assert.True(Ctrl(Of GroupBox)(frm, "gbAccessPedido").Visible)
            Ctrl(Of TextBox)(frm, "tbPasswordPed").Text = "secreta"
            Pulsa(frm, "tpConfiguracionPedido", "btnAceptarPassPed")
            Assert.False(Ctrl(Of GroupBox)(frm, "gbAccessPedido").Visible)
            Assert.Equal({"El campo CONTRASEÑA se encuentra vacío", "CONTRASEÑA incorrecta"}, dialogos.Mensajes)
        End Using
    End Sub

    <Fact>
    Public Sub SinContrasenaGuardadaUnaErroneaSeRechaza()
        ' No ClaveIni is written here, so the test checks that a stored key is not needed to
        ' reject a wrong password.
        PreparaIni()
        Using frm As New frmMain(), dialogos As New Dialogos()
            frm.Show()
            Ctrl(Of TextBox)(frm, "tbPasswordPre").Text = "otra"
            Pulsa(frm, "tpConfigPresupuesto", "btnAceptarPassPre")
            Assert.Equal({"CONTRASEÑA incorrecta"}, dialogos.Mensajes)
        End Using
    End Sub

    ''' <summary>
    ''' Writes the key and then types it on the presupuesto tab, which unlocks the configuration
    ''' tabs that later tests save from.
    ''' </summary>
    Private Shared Sub Desbloquea(ByVal frm As Form, ByVal ini As String)
        Call New IniFile(ini).Write("ClaveIni", Cifra("secreta"), "DocPdfInternal")
        Ctrl(Of TextBox)(frm, "tbPasswordPre").Text = "secreta"
        Pulsa(frm, "tpConfigPresupuesto", "btnAceptarPassPre")
    End Sub

    <Fact>
    Public Sub GuardaLaConfiguracionYAvisaDeValoresNoNumericos()
        Dim ini = PreparaIni()
        Using frm As New frmMain(), dialogos As New Dialogos()
            frm.Show()
            Desbloquea(frm, ini)
            Ctrl(Of TextBox)(frm, "tbMargenMuebles").Text = "35"
            Pulsa(frm, "tpConfigPresupuesto", "bGuardarConfigPresupuesto")
            Assert.Equal("35", New IniFile(ini).Read("MargenMuebles", "DocPdfMexConfig"))
            Assert.Equal(35.0, GlobalesVariables.GMargenMuebles)

            ' A non-numeric Transporte is still written as text, but the form adds a second
            ' message that warns about the numeric values.
            Ctrl(Of TextBox)(frm, "tbTransporte").Text = "mucho"
            Pulsa(frm, "tpConfigComplementos", "bGuardarConfigComplementos")
            Assert.Equal("mucho", New IniFile(ini).Read("Transporte", "DocPdfMexConfig"))
            Assert.Equal("Datos de configuración guardados correctamente", dialogos.Mensajes(0))
            Assert.StartsWith("Alguna de las variables de configuración numéricas no es correcta.", dialogos.Mensajes(1))
            Assert.Contains("Accede a la configuración", dialogos.Mensajes(1))
        End Using
    End Sub

    <Fact>
    Public Sub CambiaLaContrasena()
        Dim ini = PreparaIni()
        Call New IniFile(ini).Write("ClaveIni", Cifra("secreta"), "DocPdfInternal")
        Using frm As New frmMain(), dialogos As New Dialogos()
            dialogos.Responde = Sub(f)
                                    Dim cajas = f.Controls.OfType(Of TextBox).ToList()
                                    cajas(0).Text = "otra"
                                    cajas(1).Text = "nueva"
                                    cajas(2).Text = "nueva"
                                    CType(f.AcceptButton, Button).PerformClick()
                                    cajas(0).Text = "secreta"
                                    cajas(2).Text = "distinta"
                                    CType(f.AcceptButton, Button).PerformClick()
                                    cajas(2).Text = "nueva"
                                    CType(f.AcceptButton, Button).PerformClick()
                                End Sub
            frm.Show()
            Pulsa(frm, "tpConfiguracionPedido", "btnChangePassPed")
            Assert.Equal({"CONTRASEÑA incorrecta", "Las contraseñas no coinciden"}, dialogos.Mensajes)
            Assert.Equal(Cifra("nueva"), New IniFile(ini).Read("ClaveIni", "DocPdfInternal"))
            Ctrl(Of TextBox)(frm, "tbPasswordPed").Text = "nueva"
            Pulsa(frm, "tpConfiguracionPedido", "btnAceptarPassPed")
            Assert.False(Ctrl(Of GroupBox)(frm, "gbAccessPedido").Visible)
        End Using
    End Sub

    ''' <summary>
    ''' Port 0 makes the system pick a free port, which is read and then released; another process
    ''' could take it before the test binds it again.
    ''' </summary>
    Private Shared Function PuertoLibre() As Integer
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        Dim puerto = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
        Return puerto
    End Function

    <Fact>
    Public Sub TraeYAplicaElCambioDeMoneda()
        Dim ini = PreparaIni()
        Dim puerto = PuertoLibre()
        ' Points the exchange-rate URL at the local server started on the next line.
        Call New IniFile(ini).Write("UrlCambioMoneda", "http://127.0.0.1:" & puerto & "/cambio", "DocPdfInternal")
        Using servidor As New ServidorCambio(puerto, 1.25), frm As New frmMain(), dialogos As New Dialogos()
            frm.Show()
            Desbloquea(frm, ini)
            ' Both sides use ToString in the current culture, so the check does not depend on the
            ' decimal separator.
            Assert.Equal("Cambio actual: " + 1.25.ToString(), Ctrl(Of Label)(frm, "lCambioOrientativo").Text)
            Pulsa(frm, "tpConfigPresupuesto", "bGuardarEquivalencia")
            Assert.Equal(1.25.ToString(), New IniFile(ini).Read("EquivalenciaMoneda", "DocPdfMexConfig"))
            Assert.Equal(1.25, GlobalesVariables.GEquivalenciaMoneda)
            Assert.Equal({"Datos de configuración guardados correctamente"}, dialogos.Mensajes)
        End Using
    End Sub

    <Fact>
    Public Sub SinServidorDeCambioElCambioEsCero()
        Dim ini = PreparaIni()
        ' Nothing listens on the released port, so the failed request must give 0.0.
        Call New IniFile(ini).Write("UrlCambioMoneda", "http://127.0.0.1:" & PuertoLibre() & "/cambio", "DocPdfInternal")
        Assert.Equal(0.0, RequestHttp.CambioMoneda())
    End Sub

    <Fact>
    Public Sub CambiaElLogo()
        Dim ini = PreparaIni()
        ' Random temporary name with a .png extension, copied from the jpg next to the test
        ' binaries, so it cannot already exist in the program's folder.
        Dim nuevo As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".png")
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "logopdf.jpg"), nuevo)
        Using frm As New frmMain(), dialogos As New Dialogos() With {.Fichero = nuevo}
            frm.Show()
            Ctrl(Of PictureBox)(frm, "pbLogo").Image = Nothing
            Ctrl(Of Button)(frm, "btnCambiarLogo").PerformClick()
            ' Formularios holds the names of the forms shown, in order: the logo dialog and then
            ' the file dialog.
            Assert.Equal({"frmLogoDialog", "DialogForm"}, dialogos.Formularios)
            Assert.Equal(Path.GetFileName(nuevo), New IniFile(ini).Read("FileLogo", "DocPdfInternal"))
            Assert.True(File.Exists(GlobalesVariables.ExecutablePath + Path.GetFileName(nuevo)))
            Assert.Equal(GlobalesVariables.ExecutablePath + Path.GetFileName(nuevo), GlobalesVariables.GImagenLogo)
            Assert.NotNull(Ctrl(Of PictureBox)(frm, "pbLogo").Image)
            ' The old logo file is kept when a new one is chosen.
            Assert.True(File.Exists(GlobalesVariables.ExecutablePath + "logopdf.jpg"))

            ' The logo chosen again from the program's folder stays there.
            dialogos.Fichero = GlobalesVariables.ExecutablePath + Path.GetFileName(nuevo)
            Ctrl(Of Button)(frm, "btnCambiarLogo").PerformClick()
            ' The first click raised no message, so the only entry is the overwrite prompt from
            ' choosing a file that is already in the folder.
            Assert.Equal({"Se va a sobreescribir el fichero de logo. ¿Désea continuar?"}, dialogos.Mensajes)
            Assert.True(File.Exists(GlobalesVariables.ExecutablePath + Path.GetFileName(nuevo)))

            ' Another logo whose name is taken in the program's folder: cancelling keeps the saved one.
            Dim otro As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
            Directory.CreateDirectory(otro)
            otro = Path.Combine(otro, "otro.png")
            File.Copy(nuevo, otro)
            ' The True overwrite argument makes sure otro.png already exists in the program's
            ' folder, which forces the name clash.
            File.Copy(nuevo, GlobalesVariables.ExecutablePath + "otro.png", True)
            dialogos.Fichero = otro
            ' Answers every prompt with cancel, so FileLogo must still name the first logo.
            dialogos.CancelaMensajes = True
            Ctrl(Of Button)(frm, "btnCambiarLogo").PerformClick()
            Assert.Equal(Path.GetFileName(nuevo), New IniFile(ini).Read("FileLogo", "DocPdfInternal"))
            Assert.True(File.Exists(GlobalesVariables.ExecutablePath + Path.GetFileName(nuevo)))
        End Using
        ' Cleanup runs only if every assertion above passed, so a failing test leaves these files
        ' in the program's folder.
        File.Delete(GlobalesVariables.ExecutablePath + Path.GetFileName(nuevo))
        File.Delete(GlobalesVariables.ExecutablePath + "otro.png")
    End Sub

    <Fact>
    Public Sub AyudaAvisaSiNoAbreLaPaginaYSalirCierra()
        PreparaIni()
        Using frm As New frmMain(), dialogos As New Dialogos()
            frm.Show()
            Ctrl(Of Button)(frm, "bHelp").PerformClick()
            ' Under test the help page cannot be opened, so the form reports this with a message
            ' instead of throwing.
            Assert.Equal({"No se puede abrir la página"}, dialogos.Mensajes)
            Ctrl(Of Button)(frm, "btnSalir").PerformClick()
            ' Salir hides the form, and the Using block then disposes of it.
            Assert.False(frm.Visible)
        End Using
    End Sub

End Class
