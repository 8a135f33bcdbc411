' Configures and generates the PRESUPUESTO and PEDIDO PDF documents from the scene XML. On load,
' the form reads margins, discounts, IVA, installation, transport and the currency rate from the
' ini file into text boxes. AGlobales then copies those boxes into GlobalesVariables, which the
' Presupuesto generator reads, so every save writes the ini first and re-runs AGlobales. The
' configuration panels stay hidden until a password matches the key decrypted from the ini, or a
' fixed string. The logo handlers copy an image into the executable folder and record its name
' under FileLogo.
Imports System.IO
Imports KD.SDK
Imports docpdfm.Utils
Public Class frmMain


    ''' <summary>
    ''' Shared by all handlers: Read takes (key, section) and Write takes (key, value, section),
    ''' each in an ini section.
    ''' </summary>
    Dim iniFile As IniFile
    Dim clavePrivada As String
    Dim wrapper As Simple3Des

    ''' <summary>
    ''' claveIni holds the encrypted key as read from the ini, and claveInicialDesencriptada holds
    ''' its decrypted text; both start empty and are refreshed on load and on every password
    ''' attempt.
    ''' </summary>
    Dim claveIni As String
    Dim claveInicialDesencriptada As String

    ''' <summary>
    ''' Used without a KD.SDK.Appli, so _Appli stays Nothing and PEDIDO generation passes Nothing to
    ''' Presupuesto.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        iniFile = New IniFile(GlobalesVariables.GIniFile)
        clavePrivada = "<PRIVATE_KEY>"
        claveIni = ""
        claveInicialDesencriptada = ""
        ' CType throws InvalidCastException if the ini file's Wrapper is not a Simple3Des, so the
        ' form cannot be built in that case.
        wrapper = CType(iniFile.Wrapper, Simple3Des)

    End Sub

    ''' <summary>
    ''' Same setup as the parameterless constructor, but it also keeps the host Appli for PEDIDO
    ''' generation.
    ''' </summary>
    Public Sub New(appli As KD.SDK.Appli)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        iniFile = New IniFile(GlobalesVariables.GIniFile)
        clavePrivada = "<PRIVATE_KEY>"
        claveIni = ""
        claveInicialDesencriptada = ""
        wrapper = CType(iniFile.Wrapper, Simple3Des)
        Me._Appli = appli

    End Sub
    Private Sub btnGenerarPedido_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGenerarPedido.Click


        Try

            ' Only PEDIDO receives the host Appli; PRESUPUESTO is always built with Nothing.
            Dim Pedido As Presupuesto = Nothing
            If Me._Appli Is Nothing Then
                Pedido = New Presupuesto(GlobalesVariables.GxmlFromScene, "PEDIDO", Nothing)

            Else
                Pedido = New Presupuesto(GlobalesVariables.GxmlFromScene, "PEDIDO", Me._Appli)
            End If


            ' CreateDocument runs before InformeCrystal. The PDF is expected at ExecutablePath +
            ' "Orders\Ped_" + the scene reference, e.g. Orders\Ped_R12.pdf for reference R12.
            Pedido.CreateDocument()
            Pedido.InformeCrystal()


            System.Diagnostics.Process.Start(GlobalesVariables.ExecutablePath + "Orders" + "\Ped_" + GlobalesVariables.GReferenciaScene + ".pdf")
        Catch ex As IO.IOException
            ' Any IOException is reported as the PDF being held open by another program, so the
            ' user is told to close it and generate again.
            MessageBox.Show("¡¡Error!!" + vbCrLf + "Cierre el archivo PDF: " + Application.StartupPath + "\Orders" + "\Ped_" + GlobalesVariables.GReferenciaScene + ".pdf" _
                            + " y vuelva a generar el PEDIDO", "¡¡Atención!!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show("¡¡Error!!" + System.Environment.NewLine + "Se produjo el siguiente error: " + ex.Message + System.Environment.NewLine + "Pila de llamadas: " +
                            System.Environment.NewLine + ex.StackTrace, "¡¡Atención!!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub


    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The order matters: the boxes are filled before AGlobales copies them, and CargarLogo runs
    ''' after AGlobales, so when the logo file exists its full path overwrites the GImagenLogo that
    ''' AGlobales built.
    ''' </summary>
    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        tbMargenMuebles.Text = iniFile.Read("MargenMuebles", "DocPdfMexConfig")
        tbMargenAccesorios.Text = iniFile.Read("MargenAccesorios", "DocPdfMexConfig")
        tbMargenElectrodomesticos.Text = iniFile.Read("MargenElectrodomesticos", "DocPdfMexConfig")
        tbEquivalenciaMoneda.Text = iniFile.Read("EquivalenciaMoneda", "DocPdfMexConfig")

        tbInstalacion.Text = iniFile.Read("Instalacion", "DocPdfMexConfig")
        tbTransporte.Text = iniFile.Read("Transporte", "DocPdfMexConfig")
        tbIVA.Text = iniFile.Read("IVA", "DocPdfMexConfig")

        tbDescuentoMuebles.Text = iniFile.Read("DescuentoMuebles", "DocPdfMexConfig")
        tbDescuentoElectro.Text = iniFile.Read("DescuentoElectro", "DocPdfMexConfig")
        tbDescuentoAccesorios.Text = iniFile.Read("DescuentoAccesorios", "DocPdfMexConfig")

        tbIncrementoVolumen.Text = iniFile.Read("IncrementoVolumen", "DocPdfMexConfig")


        ' A missing IncrementoVolumen gets 10. GuardarConfig then writes all eleven boxes, so any
        ' other keys that were empty are stored as empty strings.
        If String.IsNullOrEmpty(tbIncrementoVolumen.Text) Then
            tbIncrementoVolumen.Text = 10
            Me.GuardarConfig()
        End If
        Dim variable As Boolean
        Dim value As String = iniFile.Read("NuevoDis", "DocPdfConfig")
        Boolean.TryParse(value, variable)

        ' Runs before any button is pressed, so generation can work without opening the
        ' configuration tabs.
        AGlobales()

        'Cargo el logo si existe
        CargarLogo()

        'Obtengo la clave cifrada
        claveIni = iniFile.Read("ClaveIni", "DocPdfInternal")
        'Desencripto la clave
        If Not String.IsNullOrEmpty(claveIni) Then
            claveInicialDesencriptada = wrapper.DecryptData(claveIni)
        End If
        'Creo la carpeta de pedidos si no existe
        If Not Directory.Exists(GlobalesVariables.ExecutablePath + "Orders") Then
            ' Both generate handlers write and open their PDFs in this folder.
            Directory.CreateDirectory(GlobalesVariables.ExecutablePath + "Orders")
        End If
        'ponemos el equivalencia a moneda.
        lEquivalenciaMoneda.Text = "$"
        ' The currency symbol is fixed to "$" for the rate, installation and transport labels,
        ' whatever the rate value is.
        lMonedaInstalacion.Text = lEquivalenciaMoneda.Text
        lMonedaTransporte.Text = lEquivalenciaMoneda.Text

    End Sub

    ''' <summary>
    ''' Shared by the three save buttons. Writing comes before AGlobales, so the ini is updated even
    ''' when AGlobales then reports bad numeric input.
    ''' </summary>
    Private Sub bGuardarConfigPresupuesto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bGuardarConfigPresupuesto.Click, bGuardarConfigPedido.Click, bGuardarConfigComplementos.Click
        Try
            GuardarConfig()
            AGlobales()
            MessageBox.Show("Datos de configuración guardados correctamente", "Operación correcta", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString(), "Error al guardar la configuración", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the eleven text boxes as raw text into section DocPdfMexConfig without any
    ''' validation; callers run AGlobales to refresh the globals.
    ''' </summary>
    Private Sub GuardarConfig()
        iniFile.Write("MargenMuebles", tbMargenMuebles.Text, "DocPdfMexConfig")
        iniFile.Write("MargenAccesorios", tbMargenAccesorios.Text, "DocPdfMexConfig")
        iniFile.Write("MargenElectrodomesticos", tbMargenElectrodomesticos.Text, "DocPdfMexConfig")
        iniFile.Write("Instalacion", tbInstalacion.Text, "DocPdfMexConfig")
        iniFile.Write("Transporte", tbTransporte.Text, "DocPdfMexConfig")
        iniFile.Write("IVA", tbIVA.Text, "DocPdfMexConfig")
        iniFile.Write("EquivalenciaMoneda", tbEquivalenciaMoneda.Text, "DocPdfMexConfig")
        iniFile.Write("DescuentoMuebles", tbDescuentoMuebles.Text, "DocPdfMexConfig")
        iniFile.Write("DescuentoAccesorios", tbDescuentoAccesorios.Text, "DocPdfMexConfig")
        iniFile.Write("DescuentoElectro", tbDescuentoElectro.Text, "DocPdfMexConfig")
        iniFile.Write("IncrementoVolumen", tbIncrementoVolumen.Text, "DocPdfMexConfig")

    End Sub

    ''' <summary>
    ''' Same flow as PEDIDO, but always without the host Appli, and the PDF is named
    ''' Pre_&lt;reference&gt;.pdf.
    ''' </summary>
    Private Sub btnGenerarPresupuesto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGenerarPresupuesto.Click
        Try
            Dim Presupuesto As Presupuesto
            Presupuesto = New Presupuesto(GlobalesVariables.GxmlFromScene, "PRESUPUESTO", Nothing)

            Presupuesto.CreateDocument()
            Presupuesto.InformeCrystal()

            System.Diagnostics.Process.Start(GlobalesVariables.ExecutablePath + "Orders" + "\Pre_" + GlobalesVariables.GReferenciaScene + ".pdf")

        Catch ex As IO.IOException
            MessageBox.Show("¡¡Error!!" + vbCrLf + "Cierre el archivo PDF: " + Application.StartupPath + "\Orders" + "\Pre_" + GlobalesVariables.GReferenciaScene + ".pdf" _
                            + " y vuelva a generar el PRESUPUESTO", "¡¡Atención!!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show("¡¡Error!!" + vbCrLf + "Se produjo una excepción no controlada en la aplicación: " + System.Environment.NewLine + ex.Message + System.Environment.NewLine + "Pila de llamadas: " + _
                            System.Environment.NewLine + ex.StackTrace, "¡¡Atención!!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Copies the configuration text boxes into GlobalesVariables, which the generators read.
    ''' Errors here are shown and not rethrown, so callers carry on.
    ''' </summary>
    Public Sub AGlobales()
        Try
            GlobalesVariables.GMargenMuebles = tbMargenMuebles.Text
            GlobalesVariables.GMargenAccesorios = tbMargenAccesorios.Text
            GlobalesVariables.GMargenElectro = tbMargenElectrodomesticos.Text
            GlobalesVariables.GInstalacion = tbInstalacion.Text
            GlobalesVariables.GTransporte = tbTransporte.Text
            GlobalesVariables.GIVA = tbIVA.Text
            GlobalesVariables.GIncrementoVolumen = tbIncrementoVolumen.Text

            GlobalesVariables.GDescuentoMueblesTexto = tbDescuentoMuebles.Text
            GlobalesVariables.GDescuentoElectroTexto = tbDescuentoElectro.Text
            GlobalesVariables.GDescuentoAccesoriosTexto = tbDescuentoAccesorios.Text
            ' Percentages are stored as fractions, e.g. a discount text of "15" gives 0.15. If a
            ' text cannot be converted, the exception jumps to the Catch and the remaining
            ' assignments are skipped.
            GlobalesVariables.GDescuentoMuebles = GlobalesVariables.GDescuentoMueblesTexto / 100
            GlobalesVariables.GDescuentoElectro = GlobalesVariables.GDescuentoElectroTexto / 100
            GlobalesVariables.GDescuentoAccesorios = GlobalesVariables.GDescuentoAccesoriosTexto / 100

            ' The ini holds only the file name, which is made absolute by prefixing
            ' ExecutablePath.
            GlobalesVariables.GImagenLogo = iniFile.Read("FileLogo", "DocPdfInternal")
            GlobalesVariables.GImagenLogo = GlobalesVariables.ExecutablePath() + GlobalesVariables.GImagenLogo

            'Indico a globales la cantidad a dividir de todas las transacciones.
            Double.TryParse(tbEquivalenciaMoneda.Text, GlobalesVariables.GEquivalenciaMoneda)
            'Este se usa para la conversión de las medidas de venta
            If GlobalesVariables.GEquivalenciaMoneda <= 0 Then
                ' TryParse leaves 0 on failure, so invalid text, 0 or a negative rate all end up
                ' as 1. For example, "abc" gives 0 and then 1, while "20.5" is kept as it is.
                GlobalesVariables.GEquivalenciaMoneda = 1
            End If
        Catch ex As Exception
            Dim msg As String = "Alguna de las variables de configuración numéricas no es correcta."
            ' The hint to open the configuration is added only when neither configuration tab is
            ' the current tab.
            If Not tcFuncionalidades.SelectedTab.Equals(tpConfigPresupuesto) And Not tcFuncionalidades.SelectedTab.Equals(tpConfiguracionPedido) Then
                msg += System.Environment.NewLine + "Accede a la configuración para modificarla o surgirán errores en la generación del presupuesto."
            End If
            MessageBox.Show(msg, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub btnCambiarLogo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCambiarLogo.Click
        ' The previous logo name is read before anything changes, so it can be deleted after the
        ' new one is recorded.
        Dim LogoAntiguo As String = iniFile.Read("FileLogo", "DocPdfInternal")
        ' The information dialog appears only when the ini value is exactly "Si".
        If iniFile.Read("MostrarMensajeLogo", "DocPdfInternal") = "Si" Then
            Dim frmLogo = New frmLogoDialog
            frmLogo.ShowDialog()
            frmLogo.Dispose()
        End If

        Dim fileOpen As OpenFileDialog = New OpenFileDialog()
        fileOpen.Title = "Elige un archivo de imagen"
        fileOpen.Filter = "Archivos .jpg (*.jpg)|*.jpg|Archivos .png (*.png)|*.png|Archivos .bmp (*.bmp)|*.bmp|Todos los archivos de imagen(*.jpg, *.png, *.bmp)|*.jpg;*.png;*.bmp"
        fileOpen.FilterIndex = 1
        fileOpen.CheckFileExists = True

        ' Example: the old logo is a.png and the user picks C:\img\b.png, with no b.png beside the
        ' executable. No overwrite prompt appears, b.png is copied and written to FileLogo, and
        ' a.png is deleted.
        If fileOpen.ShowDialog() = DialogResult.OK Then

            Dim respuesta As Boolean = True
            Dim existeArchivo As Boolean = False

            'Guardamos en fichero interno del reporte el logo de la empresa
            Dim imagenLogo As String = Path.GetFileName(fileOpen.FileName)

            'Copiamos el fichero de imagen elegdo al del ejecutable con el nombre que hemos configurado


            If File.Exists(GlobalesVariables.ExecutablePath + imagenLogo) Then

                ' Cancelling here leaves respuesta False, so the ini, the copy and the deletion
                ' are all skipped.
                respuesta = MessageBox.Show("Se va a sobreescribir el fichero de logo. ¿Désea continuar?", "¡¡Atención!!", MessageBoxButtons.OKCancel, MessageBoxIcon.Information) = DialogResult.OK
                existeArchivo = True
            End If

            ' Both checks must be taken before any file is deleted or copied. The old logo is
            ' removed only when the change is accepted, it is not the default logopdf.jpg and the
            ' new image is not already the file in the executable folder.
            Dim borrarLogo As Boolean = respuesta And LogoAntiguo <> "logopdf.jpg" And fileOpen.FileName <> GlobalesVariables.ExecutablePath + imagenLogo

            If respuesta Then

                ' The name is recorded before the copy, so if the copy throws, FileLogo already
                ' names the new file.
                iniFile.Write("FileLogo", imagenLogo, "DocPdfInternal")

                'si existia un fichero con el mismo nombre lo borramos para sobreescibirlo, salvo que sea el elegido
                If existeArchivo And fileOpen.FileName <> GlobalesVariables.ExecutablePath + imagenLogo Then
                    'Fichero destino
                    File.Delete(GlobalesVariables.ExecutablePath + imagenLogo)

                End If

                'copiamos el nuevo archivo con el [nombre configurado]
                If fileOpen.FileName <> GlobalesVariables.ExecutablePath + imagenLogo Then

                    ' File.Copy without overwrite would fail on an existing target, which is why
                    ' the existing file was deleted just above.
                    File.Copy(fileOpen.FileName, GlobalesVariables.ExecutablePath + imagenLogo)

                End If

            End If

            If borrarLogo Then

                'si el ultimo logo se llamaba igual que el nuevo no lo borro!
                If File.Exists(GlobalesVariables.ExecutablePath + LogoAntiguo) And LogoAntiguo <> imagenLogo Then
                    ' The old logo is deleted only when it is a different file name from the new
                    ' one, so picking the same name again keeps it.
                    File.Delete(GlobalesVariables.ExecutablePath + LogoAntiguo)

                End If
            End If

            'Cargo el nuevo logo
            CargarLogo()

        End If
    End Sub

    ''' <summary>
    ''' Este método muestra el logo en la ventana de configuración (lo saca desde el fichero ini)
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CargarLogo()
        ' When FileLogo is empty or names a missing file, pbLogo and GImagenLogo are left
        ' unchanged.
        Dim imagenLogo As String = iniFile.Read("FileLogo", "DocPdfInternal")
        If File.Exists(GlobalesVariables.ExecutablePath + imagenLogo) Then
            Dim stream As New FileStream(GlobalesVariables.ExecutablePath + imagenLogo, FileMode.Open, FileAccess.Read)
            pbLogo.Image = Image.FromStream(stream)
            GlobalesVariables.GImagenLogo = GlobalesVariables.ExecutablePath + imagenLogo
            stream.Close()
        End If
    End Sub

    ''' <summary>
    ''' The key is read and decrypted again on each attempt, so a password changed through
    ''' frmChangePassword works without restarting the form.
    ''' </summary>
    Private Sub btnAceptarPassPre_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptarPassPre.Click

        'Obtengo la clave cifrada
        claveIni = iniFile.Read("ClaveIni", "DocPdfInternal")
        'Desencripto la clave
        If Not String.IsNullOrEmpty(claveIni) Then claveInicialDesencriptada = wrapper.DecryptData(claveIni)

        ' Empty input is rejected before any comparison, so an empty or missing stored key can
        ' never be matched by an empty field.
        If tbPasswordPre.Text = "" Then
            MessageBox.Show("El campo CONTRASEÑA se encuentra vacío")
        Else
            ' CompareTo returning 0 means an exact match with either the decrypted key or the
            ' fixed string.
            If ((tbPasswordPre.Text.CompareTo(claveInicialDesencriptada) = 0 Or tbPasswordPre.Text.CompareTo("<MASTER_PASSWORD>") = 0)) Then
                gbAccessPresupuesto.Visible = False
                gbConfigPresupuesto.Visible = True
                ' _DatoEquivalenciaEuros stays 0 until this runs. If bGuardarEquivalencia is used before then,
                ' a rate of 0 is saved, and AGlobales maps it to 1.
                _DatoEquivalenciaEuros = RequestHttp.CambioMoneda
                ' Shows the rate fetched by RequestHttp.CambioMoneda; it is applied only through
                ' bGuardarEquivalencia.
                lCambioOrientativo.Text = "Cambio actual: " + _DatoEquivalenciaEuros.ToString
            Else
                MessageBox.Show("CONTRASEÑA incorrecta")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same check as the PRESUPUESTO handler, but it unlocks the PEDIDO panel and does not fetch
    ''' the currency rate.
    ''' </summary>
    Private Sub btnAceptarPassPed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptarPassPed.Click

        'Obtengo la clave cifrada
        claveIni = iniFile.Read("ClaveIni", "DocPdfInternal")
        'Desencripto la clave
        If Not String.IsNullOrEmpty(claveIni) Then claveInicialDesencriptada = wrapper.DecryptData(claveIni)

        If tbPasswordPed.Text = "" Then
            MessageBox.Show("El campo CONTRASEÑA se encuentra vacío")
        Else
            If ((tbPasswordPed.Text.CompareTo(claveInicialDesencriptada) = 0 Or tbPasswordPed.Text.CompareTo("<MASTER_PASSWORD>") = 0)) Then
                gbAccessPedido.Visible = False
                gbConfigPedido.Visible = True
            Else
                MessageBox.Show("CONTRASEÑA incorrecta")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Both change-password buttons open the same modal dialog and dispose it once it is closed.
    ''' </summary>
    Private Sub btnChangePassPed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChangePassPed.Click, btnChangePassPre.Click

        Dim frmCPass = New frmChangePassword()
        frmCPass.ShowDialog()
        frmCPass.Dispose()

    End Sub

    Private Sub bHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bHelp.Click
        Try
            ' Process.Start with a URL opens it in the default browser; any failure is reported
            ' with a generic message.
            System.Diagnostics.Process.Start("http://www.docvendor.example/applicats/docpdf/cliente/docpdf.html#Configuracion")
        Catch ex As Exception
            MessageBox.Show("No se puede abrir la página", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub tbDescuentos_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbDescuentoMuebles.KeyUp, tbDescuentoAccesorios.KeyUp, tbDescuentoElectro.KeyUp, tbEquivalenciaMoneda.KeyUp

        ' Pressing Enter in a discount box or the rate box runs the PEDIDO password check against
        ' tbPasswordPed's current text.
        If e.KeyCode = Keys.Enter Then
            Me.btnAceptarPassPed_Click(Nothing, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Holds the last rate fetched when the PRESUPUESTO password was accepted.
    ''' </summary>
    Dim _DatoEquivalenciaEuros As Double = 0
    ''' <summary>
    ''' Nothing when the form was built with the parameterless constructor.
    ''' </summary>
    Dim _Appli As Appli

    ''' <summary>
    ''' Puts the fetched rate into the global and the text box, then runs the normal save. AGlobales
    ''' re-parses the box, so the global ends up as the parsed value of that text.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bGuardarEquivalencia.Click
        GlobalesVariables.GEquivalenciaMoneda = _DatoEquivalenciaEuros
        tbEquivalenciaMoneda.Text = _DatoEquivalenciaEuros.ToString
        Me.bGuardarConfigPresupuesto_Click(sender, e)
    End Sub
End Class
