<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.pTitulo = New System.Windows.Forms.Panel()
        Me.pbLogo = New System.Windows.Forms.PictureBox()
        Me.lTitulo = New System.Windows.Forms.Label()
        Me.btnCambiarLogo = New System.Windows.Forms.Button()
        Me.pFuncionalidades = New System.Windows.Forms.Panel()
        Me.tcFuncionalidades = New System.Windows.Forms.TabControl()
        Me.tpGenerarDocumentos = New System.Windows.Forms.TabPage()
        Me.bHelp = New System.Windows.Forms.Button()
        Me.btnSalir = New System.Windows.Forms.Button()
        Me.btnGenerarPresupuesto = New System.Windows.Forms.Button()
        Me.btnGenerarPedido = New System.Windows.Forms.Button()
        Me.tpConfiguracionPedido = New System.Windows.Forms.TabPage()
        Me.gbConfigPedido = New System.Windows.Forms.GroupBox()
        Me.gbAccessPedido = New System.Windows.Forms.GroupBox()
        Me.btnChangePassPed = New System.Windows.Forms.Button()
        Me.btnAceptarPassPed = New System.Windows.Forms.Button()
        Me.tbPasswordPed = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.tbDescuentoAccesorios = New System.Windows.Forms.TextBox()
        Me.lDescuentoPorModelos = New System.Windows.Forms.Label()
        Me.tbDescuentoElectro = New System.Windows.Forms.TextBox()
        Me.lDescuentoElectro = New System.Windows.Forms.Label()
        Me.bGuardarConfigPedido = New System.Windows.Forms.Button()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.tbDescuentoMuebles = New System.Windows.Forms.TextBox()
        Me.lDescuentoMuebles = New System.Windows.Forms.Label()
        Me.tpConfigPresupuesto = New System.Windows.Forms.TabPage()
        Me.gbConfigPresupuesto = New System.Windows.Forms.GroupBox()
        Me.gbAccessPresupuesto = New System.Windows.Forms.GroupBox()
        Me.btnChangePassPre = New System.Windows.Forms.Button()
        Me.btnAceptarPassPre = New System.Windows.Forms.Button()
        Me.tbPasswordPre = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.bGuardarConfigPresupuesto = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.tbMargenElectrodomesticos = New System.Windows.Forms.TextBox()
        Me.lMargenElectrodomesticos = New System.Windows.Forms.Label()
        Me.tbMargenAccesorios = New System.Windows.Forms.TextBox()
        Me.lMargenAccesorios = New System.Windows.Forms.Label()
        Me.tbMargenMuebles = New System.Windows.Forms.TextBox()
        Me.lMargenMuebles = New System.Windows.Forms.Label()
        Me.tbEquivalenciaMoneda = New System.Windows.Forms.TextBox()
        Me.lEquivalencia = New System.Windows.Forms.Label()
        Me.lEquivalenciaMoneda = New System.Windows.Forms.Label()
        Me.bGuardarEquivalencia = New System.Windows.Forms.Button()
        Me.lCambioOrientativo = New System.Windows.Forms.Label()
        Me.tpConfigComplementos = New System.Windows.Forms.TabPage()
        Me.tbNotaPresupuesto = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.bGuardarConfigComplementos = New System.Windows.Forms.Button()
        Me.lMonedaTransporte = New System.Windows.Forms.Label()
        Me.tbTransporte = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.tbIVA = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.lMonedaInstalacion = New System.Windows.Forms.Label()
        Me.tbInstalacion = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tbIncrementoVolumen = New System.Windows.Forms.TextBox()
        Me.lIncrementoVolumen = New System.Windows.Forms.Label()
        Me.pTitulo.SuspendLayout()
        CType(Me.pbLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pFuncionalidades.SuspendLayout()
        Me.tcFuncionalidades.SuspendLayout()
        Me.tpGenerarDocumentos.SuspendLayout()
        Me.tpConfiguracionPedido.SuspendLayout()
        Me.gbConfigPedido.SuspendLayout()
        Me.gbAccessPedido.SuspendLayout()
        Me.tpConfigPresupuesto.SuspendLayout()
        Me.gbConfigPresupuesto.SuspendLayout()
        Me.gbAccessPresupuesto.SuspendLayout()
        Me.tpConfigComplementos.SuspendLayout()
        Me.SuspendLayout()
        '
        'pTitulo
        '
        Me.pTitulo.Controls.Add(Me.pbLogo)
        Me.pTitulo.Controls.Add(Me.lTitulo)
        Me.pTitulo.Controls.Add(Me.btnCambiarLogo)
        Me.pTitulo.Dock = System.Windows.Forms.DockStyle.Top
        Me.pTitulo.Location = New System.Drawing.Point(0, 0)
        Me.pTitulo.Name = "pTitulo"
        Me.pTitulo.Size = New System.Drawing.Size(492, 75)
        Me.pTitulo.TabIndex = 1
        '
        'pbLogo
        '
        Me.pbLogo.Location = New System.Drawing.Point(245, 3)
        Me.pbLogo.Name = "pbLogo"
        Me.pbLogo.Size = New System.Drawing.Size(243, 66)
        Me.pbLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbLogo.TabIndex = 2
        Me.pbLogo.TabStop = False
        '
        'lTitulo
        '
        Me.lTitulo.AutoSize = True
        Me.lTitulo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lTitulo.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.lTitulo.Location = New System.Drawing.Point(12, 9)
        Me.lTitulo.Name = "lTitulo"
        Me.lTitulo.Size = New System.Drawing.Size(210, 16)
        Me.lTitulo.TabIndex = 1
        Me.lTitulo.Text = "Documentos NovaPlan"
        '
        'btnCambiarLogo
        '
        Me.btnCambiarLogo.Location = New System.Drawing.Point(12, 46)
        Me.btnCambiarLogo.Name = "btnCambiarLogo"
        Me.btnCambiarLogo.Size = New System.Drawing.Size(114, 23)
        Me.btnCambiarLogo.TabIndex = 0
        Me.btnCambiarLogo.Text = "Cambiar Logo"
        Me.btnCambiarLogo.UseVisualStyleBackColor = True
        '
        'pFuncionalidades
        '
        Me.pFuncionalidades.Controls.Add(Me.tcFuncionalidades)
        Me.pFuncionalidades.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pFuncionalidades.Location = New System.Drawing.Point(0, 75)
        Me.pFuncionalidades.Name = "pFuncionalidades"
        Me.pFuncionalidades.Size = New System.Drawing.Size(492, 220)
        Me.pFuncionalidades.TabIndex = 2
        '
        'tcFuncionalidades
        '
        Me.tcFuncionalidades.Controls.Add(Me.tpGenerarDocumentos)
        Me.tcFuncionalidades.Controls.Add(Me.tpConfiguracionPedido)
        Me.tcFuncionalidades.Controls.Add(Me.tpConfigPresupuesto)
        Me.tcFuncionalidades.Controls.Add(Me.tpConfigComplementos)
        Me.tcFuncionalidades.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tcFuncionalidades.Location = New System.Drawing.Point(0, 0)
        Me.tcFuncionalidades.Name = "tcFuncionalidades"
        Me.tcFuncionalidades.SelectedIndex = 0
        Me.tcFuncionalidades.Size = New System.Drawing.Size(492, 220)
        Me.tcFuncionalidades.TabIndex = 0
        '
        'tpGenerarDocumentos
        '
        Me.tpGenerarDocumentos.Controls.Add(Me.bHelp)
        Me.tpGenerarDocumentos.Controls.Add(Me.btnSalir)
        Me.tpGenerarDocumentos.Controls.Add(Me.btnGenerarPresupuesto)
        Me.tpGenerarDocumentos.Controls.Add(Me.btnGenerarPedido)
        Me.tpGenerarDocumentos.Location = New System.Drawing.Point(4, 22)
        Me.tpGenerarDocumentos.Name = "tpGenerarDocumentos"
        Me.tpGenerarDocumentos.Padding = New System.Windows.Forms.Padding(3)
        Me.tpGenerarDocumentos.Size = New System.Drawing.Size(484, 194)
        Me.tpGenerarDocumentos.TabIndex = 0
        Me.tpGenerarDocumentos.Text = "Generar documentos"
        Me.tpGenerarDocumentos.UseVisualStyleBackColor = True
        '
        'bHelp
        '
        Me.bHelp.Image = My.Resources.Resources.help
        Me.bHelp.Location = New System.Drawing.Point(442, 153)
        Me.bHelp.Name = "bHelp"
        Me.bHelp.Size = New System.Drawing.Size(39, 39)
        Me.bHelp.TabIndex = 5
        Me.bHelp.UseVisualStyleBackColor = True
        '
        'btnSalir
        '
        Me.btnSalir.Image = My.Resources.Resources.salir2
        Me.btnSalir.Location = New System.Drawing.Point(319, 41)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(117, 113)
        Me.btnSalir.TabIndex = 4
        Me.btnSalir.Text = "Salir"
        Me.btnSalir.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnSalir.UseVisualStyleBackColor = True
        '
        'btnGenerarPresupuesto
        '
        Me.btnGenerarPresupuesto.Image = My.Resources.Resources.presupuesto
        Me.btnGenerarPresupuesto.Location = New System.Drawing.Point(179, 41)
        Me.btnGenerarPresupuesto.Name = "btnGenerarPresupuesto"
        Me.btnGenerarPresupuesto.Size = New System.Drawing.Size(117, 113)
        Me.btnGenerarPresupuesto.TabIndex = 2
        Me.btnGenerarPresupuesto.Text = "Presupuesto"
        Me.btnGenerarPresupuesto.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnGenerarPresupuesto.UseVisualStyleBackColor = True
        '
        'btnGenerarPedido
        '
        Me.btnGenerarPedido.Image = My.Resources.Resources.pedido
        Me.btnGenerarPedido.Location = New System.Drawing.Point(39, 41)
        Me.btnGenerarPedido.Name = "btnGenerarPedido"
        Me.btnGenerarPedido.Size = New System.Drawing.Size(117, 113)
        Me.btnGenerarPedido.TabIndex = 1
        Me.btnGenerarPedido.Text = "Pedido"
        Me.btnGenerarPedido.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnGenerarPedido.UseVisualStyleBackColor = True
        '
        'tpConfiguracionPedido
        '
        Me.tpConfiguracionPedido.Controls.Add(Me.gbConfigPedido)
        Me.tpConfiguracionPedido.Location = New System.Drawing.Point(4, 22)
        Me.tpConfiguracionPedido.Name = "tpConfiguracionPedido"
        Me.tpConfiguracionPedido.Size = New System.Drawing.Size(484, 194)
        Me.tpConfiguracionPedido.TabIndex = 3
        Me.tpConfiguracionPedido.Text = "Configuración Pedido"
        Me.tpConfiguracionPedido.UseVisualStyleBackColor = True
        '
        'gbConfigPedido
        '
        Me.gbConfigPedido.Controls.Add(Me.gbAccessPedido)
        Me.gbConfigPedido.Controls.Add(Me.Label12)
        Me.gbConfigPedido.Controls.Add(Me.Label13)
        Me.gbConfigPedido.Controls.Add(Me.tbDescuentoAccesorios)
        Me.gbConfigPedido.Controls.Add(Me.lDescuentoPorModelos)
        Me.gbConfigPedido.Controls.Add(Me.tbDescuentoElectro)
        Me.gbConfigPedido.Controls.Add(Me.lDescuentoElectro)
        Me.gbConfigPedido.Controls.Add(Me.bGuardarConfigPedido)
        Me.gbConfigPedido.Controls.Add(Me.Label18)
        Me.gbConfigPedido.Controls.Add(Me.tbDescuentoMuebles)
        Me.gbConfigPedido.Controls.Add(Me.lDescuentoMuebles)
        Me.gbConfigPedido.Controls.Add(Me.Label2)
        Me.gbConfigPedido.Controls.Add(Me.tbIncrementoVolumen)
        Me.gbConfigPedido.Controls.Add(Me.lIncrementoVolumen)
        Me.gbConfigPedido.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbConfigPedido.Location = New System.Drawing.Point(0, 0)
        Me.gbConfigPedido.Name = "gbConfigPedido"
        Me.gbConfigPedido.Size = New System.Drawing.Size(484, 194)
        Me.gbConfigPedido.TabIndex = 3
        Me.gbConfigPedido.TabStop = False
        Me.gbConfigPedido.Text = "Pedido"
        '
        'gbAccessPedido
        '
        Me.gbAccessPedido.Controls.Add(Me.btnChangePassPed)
        Me.gbAccessPedido.Controls.Add(Me.btnAceptarPassPed)
        Me.gbAccessPedido.Controls.Add(Me.tbPasswordPed)
        Me.gbAccessPedido.Controls.Add(Me.Label1)
        Me.gbAccessPedido.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbAccessPedido.Location = New System.Drawing.Point(3, 16)
        Me.gbAccessPedido.Name = "gbAccessPedido"
        Me.gbAccessPedido.Size = New System.Drawing.Size(478, 175)
        Me.gbAccessPedido.TabIndex = 22
        Me.gbAccessPedido.TabStop = False
        Me.gbAccessPedido.Text = "Acceso"
        '
        'btnChangePassPed
        '
        Me.btnChangePassPed.Location = New System.Drawing.Point(303, 96)
        Me.btnChangePassPed.Name = "btnChangePassPed"
        Me.btnChangePassPed.Size = New System.Drawing.Size(82, 72)
        Me.btnChangePassPed.TabIndex = 10
        Me.btnChangePassPed.Text = "Cambiar Contraseña"
        Me.btnChangePassPed.UseVisualStyleBackColor = True
        '
        'btnAceptarPassPed
        '
        Me.btnAceptarPassPed.Location = New System.Drawing.Point(394, 96)
        Me.btnAceptarPassPed.Name = "btnAceptarPassPed"
        Me.btnAceptarPassPed.Size = New System.Drawing.Size(82, 72)
        Me.btnAceptarPassPed.TabIndex = 9
        Me.btnAceptarPassPed.Text = "Aceptar"
        Me.btnAceptarPassPed.UseVisualStyleBackColor = True
        '
        'tbPasswordPed
        '
        Me.tbPasswordPed.Location = New System.Drawing.Point(87, 22)
        Me.tbPasswordPed.Name = "tbPasswordPed"
        Me.tbPasswordPed.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.tbPasswordPed.Size = New System.Drawing.Size(137, 20)
        Me.tbPasswordPed.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(17, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(64, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Contraseña:"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(244, 74)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(15, 13)
        Me.Label12.TabIndex = 17
        Me.Label12.Text = "%"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(244, 48)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(15, 13)
        Me.Label13.TabIndex = 16
        Me.Label13.Text = "%"
        '
        'tbDescuentoAccesorios
        '
        Me.tbDescuentoAccesorios.Location = New System.Drawing.Point(156, 70)
        Me.tbDescuentoAccesorios.Name = "tbDescuentoAccesorios"
        Me.tbDescuentoAccesorios.Size = New System.Drawing.Size(82, 20)
        Me.tbDescuentoAccesorios.TabIndex = 14
        '
        'lDescuentoPorModelos
        '
        Me.lDescuentoPorModelos.AutoSize = True
        Me.lDescuentoPorModelos.Location = New System.Drawing.Point(17, 77)
        Me.lDescuentoPorModelos.Name = "lDescuentoPorModelos"
        Me.lDescuentoPorModelos.Size = New System.Drawing.Size(116, 13)
        Me.lDescuentoPorModelos.TabIndex = 15
        Me.lDescuentoPorModelos.Text = "Descuento accesorios:"
        '
        'tbDescuentoElectro
        '
        Me.tbDescuentoElectro.Location = New System.Drawing.Point(156, 44)
        Me.tbDescuentoElectro.Name = "tbDescuentoElectro"
        Me.tbDescuentoElectro.Size = New System.Drawing.Size(82, 20)
        Me.tbDescuentoElectro.TabIndex = 13
        '
        'lDescuentoElectro
        '
        Me.lDescuentoElectro.AutoSize = True
        Me.lDescuentoElectro.Location = New System.Drawing.Point(17, 51)
        Me.lDescuentoElectro.Name = "lDescuentoElectro"
        Me.lDescuentoElectro.Size = New System.Drawing.Size(100, 13)
        Me.lDescuentoElectro.TabIndex = 12
        Me.lDescuentoElectro.Text = "Descuento electro.:"
        '
        'bGuardarConfigPedido
        '
        Me.bGuardarConfigPedido.Location = New System.Drawing.Point(394, 91)
        Me.bGuardarConfigPedido.Name = "bGuardarConfigPedido"
        Me.bGuardarConfigPedido.Size = New System.Drawing.Size(82, 72)
        Me.bGuardarConfigPedido.TabIndex = 9
        Me.bGuardarConfigPedido.Text = "Guardar"
        Me.bGuardarConfigPedido.UseVisualStyleBackColor = True
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(244, 22)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(15, 13)
        Me.Label18.TabIndex = 11
        Me.Label18.Text = "%"
        '
        'tbDescuentoMuebles
        '
        Me.tbDescuentoMuebles.Location = New System.Drawing.Point(156, 18)
        Me.tbDescuentoMuebles.Name = "tbDescuentoMuebles"
        Me.tbDescuentoMuebles.Size = New System.Drawing.Size(82, 20)
        Me.tbDescuentoMuebles.TabIndex = 4
        '
        'lDescuentoMuebles
        '
        Me.lDescuentoMuebles.AutoSize = True
        Me.lDescuentoMuebles.Location = New System.Drawing.Point(17, 25)
        Me.lDescuentoMuebles.Name = "lDescuentoMuebles"
        Me.lDescuentoMuebles.Size = New System.Drawing.Size(104, 13)
        Me.lDescuentoMuebles.TabIndex = 4
        Me.lDescuentoMuebles.Text = "Descuento muebles:"
        '
        'tpConfigPresupuesto
        '
        Me.tpConfigPresupuesto.Controls.Add(Me.gbConfigPresupuesto)
        Me.tpConfigPresupuesto.Location = New System.Drawing.Point(4, 22)
        Me.tpConfigPresupuesto.Name = "tpConfigPresupuesto"
        Me.tpConfigPresupuesto.Size = New System.Drawing.Size(484, 194)
        Me.tpConfigPresupuesto.TabIndex = 2
        Me.tpConfigPresupuesto.Text = "Configuración Presupuesto"
        Me.tpConfigPresupuesto.UseVisualStyleBackColor = True
        '
        'gbConfigPresupuesto
        '
        Me.gbConfigPresupuesto.Controls.Add(Me.gbAccessPresupuesto)
        Me.gbConfigPresupuesto.Controls.Add(Me.bGuardarConfigPresupuesto)
        Me.gbConfigPresupuesto.Controls.Add(Me.Label6)
        Me.gbConfigPresupuesto.Controls.Add(Me.Label5)
        Me.gbConfigPresupuesto.Controls.Add(Me.Label4)
        Me.gbConfigPresupuesto.Controls.Add(Me.tbMargenElectrodomesticos)
        Me.gbConfigPresupuesto.Controls.Add(Me.lMargenElectrodomesticos)
        Me.gbConfigPresupuesto.Controls.Add(Me.tbMargenAccesorios)
        Me.gbConfigPresupuesto.Controls.Add(Me.lMargenAccesorios)
        Me.gbConfigPresupuesto.Controls.Add(Me.tbMargenMuebles)
        Me.gbConfigPresupuesto.Controls.Add(Me.lMargenMuebles)
        Me.gbConfigPresupuesto.Controls.Add(Me.tbEquivalenciaMoneda)
        Me.gbConfigPresupuesto.Controls.Add(Me.lEquivalencia)
        Me.gbConfigPresupuesto.Controls.Add(Me.lEquivalenciaMoneda)
        Me.gbConfigPresupuesto.Controls.Add(Me.bGuardarEquivalencia)
        Me.gbConfigPresupuesto.Controls.Add(Me.lCambioOrientativo)
        Me.gbConfigPresupuesto.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbConfigPresupuesto.Location = New System.Drawing.Point(0, 0)
        Me.gbConfigPresupuesto.Name = "gbConfigPresupuesto"
        Me.gbConfigPresupuesto.Size = New System.Drawing.Size(484, 194)
        Me.gbConfigPresupuesto.TabIndex = 2
        Me.gbConfigPresupuesto.TabStop = False
        Me.gbConfigPresupuesto.Text = "Presupuesto"
        '
        'gbAccessPresupuesto
        '
        Me.gbAccessPresupuesto.Controls.Add(Me.btnChangePassPre)
        Me.gbAccessPresupuesto.Controls.Add(Me.btnAceptarPassPre)
        Me.gbAccessPresupuesto.Controls.Add(Me.tbPasswordPre)
        Me.gbAccessPresupuesto.Controls.Add(Me.Label22)
        Me.gbAccessPresupuesto.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbAccessPresupuesto.Location = New System.Drawing.Point(3, 16)
        Me.gbAccessPresupuesto.Name = "gbAccessPresupuesto"
        Me.gbAccessPresupuesto.Size = New System.Drawing.Size(478, 175)
        Me.gbAccessPresupuesto.TabIndex = 21
        Me.gbAccessPresupuesto.TabStop = False
        Me.gbAccessPresupuesto.Text = "Acceso"
        '
        'btnChangePassPre
        '
        Me.btnChangePassPre.Location = New System.Drawing.Point(303, 96)
        Me.btnChangePassPre.Name = "btnChangePassPre"
        Me.btnChangePassPre.Size = New System.Drawing.Size(82, 72)
        Me.btnChangePassPre.TabIndex = 11
        Me.btnChangePassPre.Text = "Cambiar Contraseña"
        Me.btnChangePassPre.UseVisualStyleBackColor = True
        '
        'btnAceptarPassPre
        '
        Me.btnAceptarPassPre.Location = New System.Drawing.Point(394, 96)
        Me.btnAceptarPassPre.Name = "btnAceptarPassPre"
        Me.btnAceptarPassPre.Size = New System.Drawing.Size(82, 72)
        Me.btnAceptarPassPre.TabIndex = 9
        Me.btnAceptarPassPre.Text = "Aceptar"
        Me.btnAceptarPassPre.UseVisualStyleBackColor = True
        '
        'tbPasswordPre
        '
        Me.tbPasswordPre.Location = New System.Drawing.Point(87, 22)
        Me.tbPasswordPre.Name = "tbPasswordPre"
        Me.tbPasswordPre.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.tbPasswordPre.Size = New System.Drawing.Size(138, 20)
        Me.tbPasswordPre.TabIndex = 3
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(17, 25)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(64, 13)
        Me.Label22.TabIndex = 2
        Me.Label22.Text = "Contraseña:"
        '
        'bGuardarConfigPresupuesto
        '
        Me.bGuardarConfigPresupuesto.Location = New System.Drawing.Point(394, 96)
        Me.bGuardarConfigPresupuesto.Name = "bGuardarConfigPresupuesto"
        Me.bGuardarConfigPresupuesto.Size = New System.Drawing.Size(82, 72)
        Me.bGuardarConfigPresupuesto.TabIndex = 9
        Me.bGuardarConfigPresupuesto.Text = "Guardar"
        Me.bGuardarConfigPresupuesto.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(244, 75)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(15, 13)
        Me.Label6.TabIndex = 12
        Me.Label6.Text = "%"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(244, 48)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(15, 13)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "%"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(244, 22)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(15, 13)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "%"
        '
        'tbMargenElectrodomesticos
        '
        Me.tbMargenElectrodomesticos.Location = New System.Drawing.Point(156, 70)
        Me.tbMargenElectrodomesticos.Name = "tbMargenElectrodomesticos"
        Me.tbMargenElectrodomesticos.Size = New System.Drawing.Size(82, 20)
        Me.tbMargenElectrodomesticos.TabIndex = 5
        '
        'lMargenElectrodomesticos
        '
        Me.lMargenElectrodomesticos.AutoSize = True
        Me.lMargenElectrodomesticos.Location = New System.Drawing.Point(17, 77)
        Me.lMargenElectrodomesticos.Name = "lMargenElectrodomesticos"
        Me.lMargenElectrodomesticos.Size = New System.Drawing.Size(134, 13)
        Me.lMargenElectrodomesticos.TabIndex = 6
        Me.lMargenElectrodomesticos.Text = "Margen electrodomésticos:"
        '
        'tbMargenAccesorios
        '
        Me.tbMargenAccesorios.Location = New System.Drawing.Point(156, 44)
        Me.tbMargenAccesorios.Name = "tbMargenAccesorios"
        Me.tbMargenAccesorios.Size = New System.Drawing.Size(82, 20)
        Me.tbMargenAccesorios.TabIndex = 4
        '
        'lMargenAccesorios
        '
        Me.lMargenAccesorios.AutoSize = True
        Me.lMargenAccesorios.Location = New System.Drawing.Point(17, 51)
        Me.lMargenAccesorios.Name = "lMargenAccesorios"
        Me.lMargenAccesorios.Size = New System.Drawing.Size(100, 13)
        Me.lMargenAccesorios.TabIndex = 4
        Me.lMargenAccesorios.Text = "Margen accesorios:"
        '
        'tbMargenMuebles
        '
        Me.tbMargenMuebles.Location = New System.Drawing.Point(156, 18)
        Me.tbMargenMuebles.Name = "tbMargenMuebles"
        Me.tbMargenMuebles.Size = New System.Drawing.Size(82, 20)
        Me.tbMargenMuebles.TabIndex = 3
        '
        'lMargenMuebles
        '
        Me.lMargenMuebles.AutoSize = True
        Me.lMargenMuebles.Location = New System.Drawing.Point(17, 25)
        Me.lMargenMuebles.Name = "lMargenMuebles"
        Me.lMargenMuebles.Size = New System.Drawing.Size(88, 13)
        Me.lMargenMuebles.TabIndex = 2
        Me.lMargenMuebles.Text = "Margen muebles:"
        '
        'tbEquivalenciaMoneda
        '
        Me.tbEquivalenciaMoneda.Location = New System.Drawing.Point(156, 96)
        Me.tbEquivalenciaMoneda.Name = "tbEquivalenciaMoneda"
        Me.tbEquivalenciaMoneda.Size = New System.Drawing.Size(82, 20)
        Me.tbEquivalenciaMoneda.TabIndex = 22
        '
        'lEquivalencia
        '
        Me.lEquivalencia.AutoSize = True
        Me.lEquivalencia.Location = New System.Drawing.Point(17, 103)
        Me.lEquivalencia.Name = "lEquivalencia"
        Me.lEquivalencia.Size = New System.Drawing.Size(106, 13)
        Me.lEquivalencia.TabIndex = 23
        Me.lEquivalencia.Text = "Equivalencia a euros"
        '
        'lEquivalenciaMoneda
        '
        Me.lEquivalenciaMoneda.AutoSize = True
        Me.lEquivalenciaMoneda.Location = New System.Drawing.Point(244, 99)
        Me.lEquivalenciaMoneda.Name = "lEquivalenciaMoneda"
        Me.lEquivalenciaMoneda.Size = New System.Drawing.Size(13, 13)
        Me.lEquivalenciaMoneda.TabIndex = 24
        Me.lEquivalenciaMoneda.Text = "$"
        '
        'bGuardarEquivalencia
        '
        Me.bGuardarEquivalencia.Location = New System.Drawing.Point(156, 122)
        Me.bGuardarEquivalencia.Name = "bGuardarEquivalencia"
        Me.bGuardarEquivalencia.Size = New System.Drawing.Size(82, 22)
        Me.bGuardarEquivalencia.TabIndex = 26
        Me.bGuardarEquivalencia.Text = "Guardar"
        Me.bGuardarEquivalencia.UseVisualStyleBackColor = True
        '
        'lCambioOrientativo
        '
        Me.lCambioOrientativo.AutoSize = True
        Me.lCambioOrientativo.Location = New System.Drawing.Point(17, 131)
        Me.lCambioOrientativo.Name = "lCambioOrientativo"
        Me.lCambioOrientativo.Size = New System.Drawing.Size(80, 13)
        Me.lCambioOrientativo.TabIndex = 25
        Me.lCambioOrientativo.Text = "Cambio actual: "
        '
        'tpConfigComplementos
        '
        Me.tpConfigComplementos.Controls.Add(Me.tbNotaPresupuesto)
        Me.tpConfigComplementos.Controls.Add(Me.Label7)
        Me.tpConfigComplementos.Controls.Add(Me.bGuardarConfigComplementos)
        Me.tpConfigComplementos.Controls.Add(Me.lMonedaTransporte)
        Me.tpConfigComplementos.Controls.Add(Me.tbTransporte)
        Me.tpConfigComplementos.Controls.Add(Me.Label3)
        Me.tpConfigComplementos.Controls.Add(Me.Label8)
        Me.tpConfigComplementos.Controls.Add(Me.tbIVA)
        Me.tpConfigComplementos.Controls.Add(Me.Label11)
        Me.tpConfigComplementos.Controls.Add(Me.lMonedaInstalacion)
        Me.tpConfigComplementos.Controls.Add(Me.tbInstalacion)
        Me.tpConfigComplementos.Controls.Add(Me.Label15)
        Me.tpConfigComplementos.Location = New System.Drawing.Point(4, 22)
        Me.tpConfigComplementos.Name = "tpConfigComplementos"
        Me.tpConfigComplementos.Padding = New System.Windows.Forms.Padding(3)
        Me.tpConfigComplementos.Size = New System.Drawing.Size(484, 194)
        Me.tpConfigComplementos.TabIndex = 4
        Me.tpConfigComplementos.Text = "Complementos"
        Me.tpConfigComplementos.UseVisualStyleBackColor = True
        '
        'tbNotaPresupuesto
        '
        Me.tbNotaPresupuesto.Location = New System.Drawing.Point(8, 131)
        Me.tbNotaPresupuesto.Multiline = True
        Me.tbNotaPresupuesto.Name = "tbNotaPresupuesto"
        Me.tbNotaPresupuesto.Size = New System.Drawing.Size(380, 55)
        Me.tbNotaPresupuesto.TabIndex = 32
        Me.tbNotaPresupuesto.Visible = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(8, 114)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(202, 13)
        Me.Label7.TabIndex = 31
        Me.Label7.Text = "Nota (Aparecerá al final del presupuesto):"
        Me.Label7.Visible = False
        '
        'bGuardarConfigComplementos
        '
        Me.bGuardarConfigComplementos.Location = New System.Drawing.Point(394, 114)
        Me.bGuardarConfigComplementos.Name = "bGuardarConfigComplementos"
        Me.bGuardarConfigComplementos.Size = New System.Drawing.Size(82, 72)
        Me.bGuardarConfigComplementos.TabIndex = 30
        Me.bGuardarConfigComplementos.Text = "Guardar"
        Me.bGuardarConfigComplementos.UseVisualStyleBackColor = True
        '
        'lMonedaTransporte
        '
        Me.lMonedaTransporte.AutoSize = True
        Me.lMonedaTransporte.Location = New System.Drawing.Point(163, 50)
        Me.lMonedaTransporte.Name = "lMonedaTransporte"
        Me.lMonedaTransporte.Size = New System.Drawing.Size(13, 13)
        Me.lMonedaTransporte.TabIndex = 29
        Me.lMonedaTransporte.Text = "€"
        '
        'tbTransporte
        '
        Me.tbTransporte.Location = New System.Drawing.Point(75, 47)
        Me.tbTransporte.Name = "tbTransporte"
        Me.tbTransporte.Size = New System.Drawing.Size(82, 20)
        Me.tbTransporte.TabIndex = 22
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(3, 50)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(61, 13)
        Me.Label3.TabIndex = 28
        Me.Label3.Text = "Transporte:"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(163, 79)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(15, 13)
        Me.Label8.TabIndex = 27
        Me.Label8.Text = "%"
        '
        'tbIVA
        '
        Me.tbIVA.Location = New System.Drawing.Point(75, 76)
        Me.tbIVA.Name = "tbIVA"
        Me.tbIVA.Size = New System.Drawing.Size(82, 20)
        Me.tbIVA.TabIndex = 23
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(8, 79)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(27, 13)
        Me.Label11.TabIndex = 26
        Me.Label11.Text = "IVA:"
        '
        'lMonedaInstalacion
        '
        Me.lMonedaInstalacion.AutoSize = True
        Me.lMonedaInstalacion.Location = New System.Drawing.Point(163, 21)
        Me.lMonedaInstalacion.Name = "lMonedaInstalacion"
        Me.lMonedaInstalacion.Size = New System.Drawing.Size(13, 13)
        Me.lMonedaInstalacion.TabIndex = 25
        Me.lMonedaInstalacion.Text = "€"
        '
        'tbInstalacion
        '
        Me.tbInstalacion.Location = New System.Drawing.Point(75, 18)
        Me.tbInstalacion.Name = "tbInstalacion"
        Me.tbInstalacion.Size = New System.Drawing.Size(82, 20)
        Me.tbInstalacion.TabIndex = 21
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(3, 21)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(61, 13)
        Me.Label15.TabIndex = 24
        Me.Label15.Text = "Instalación:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(244, 100)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(15, 13)
        Me.Label2.TabIndex = 25
        Me.Label2.Text = "%"
        '
        'tbIncrementoVolumen
        '
        Me.tbIncrementoVolumen.Location = New System.Drawing.Point(156, 96)
        Me.tbIncrementoVolumen.Name = "tbIncrementoVolumen"
        Me.tbIncrementoVolumen.Size = New System.Drawing.Size(82, 20)
        Me.tbIncrementoVolumen.TabIndex = 23
        '
        'lIncrementoVolumen
        '
        Me.lIncrementoVolumen.AutoSize = True
        Me.lIncrementoVolumen.Location = New System.Drawing.Point(17, 103)
        Me.lIncrementoVolumen.Name = "lIncrementoVolumen"
        Me.lIncrementoVolumen.Size = New System.Drawing.Size(135, 13)
        Me.lIncrementoVolumen.TabIndex = 24
        Me.lIncrementoVolumen.Text = "Incremento sobre volumen:"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(492, 295)
        Me.Controls.Add(Me.pFuncionalidades)
        Me.Controls.Add(Me.pTitulo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Presupuestos/Pedidos rápidos NovaPlan - InSitu"
        Me.pTitulo.ResumeLayout(False)
        Me.pTitulo.PerformLayout()
        CType(Me.pbLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pFuncionalidades.ResumeLayout(False)
        Me.tcFuncionalidades.ResumeLayout(False)
        Me.tpGenerarDocumentos.ResumeLayout(False)
        Me.tpConfiguracionPedido.ResumeLayout(False)
        Me.gbConfigPedido.ResumeLayout(False)
        Me.gbConfigPedido.PerformLayout()
        Me.gbAccessPedido.ResumeLayout(False)
        Me.gbAccessPedido.PerformLayout()
        Me.tpConfigPresupuesto.ResumeLayout(False)
        Me.gbConfigPresupuesto.ResumeLayout(False)
        Me.gbConfigPresupuesto.PerformLayout()
        Me.gbAccessPresupuesto.ResumeLayout(False)
        Me.gbAccessPresupuesto.PerformLayout()
        Me.tpConfigComplementos.ResumeLayout(False)
        Me.tpConfigComplementos.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pTitulo As System.Windows.Forms.Panel
    Friend WithEvents pFuncionalidades As System.Windows.Forms.Panel
    Friend WithEvents tcFuncionalidades As System.Windows.Forms.TabControl
    Friend WithEvents tpGenerarDocumentos As System.Windows.Forms.TabPage
    Friend WithEvents btnSalir As System.Windows.Forms.Button
    Friend WithEvents btnGenerarPresupuesto As System.Windows.Forms.Button
    Friend WithEvents btnGenerarPedido As System.Windows.Forms.Button
    Friend WithEvents tpConfiguracionPedido As System.Windows.Forms.TabPage
    Friend WithEvents gbConfigPedido As System.Windows.Forms.GroupBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents tbDescuentoAccesorios As System.Windows.Forms.TextBox
    Friend WithEvents lDescuentoPorModelos As System.Windows.Forms.Label
    Friend WithEvents tbDescuentoElectro As System.Windows.Forms.TextBox
    Friend WithEvents lDescuentoElectro As System.Windows.Forms.Label
    Friend WithEvents bGuardarConfigPedido As System.Windows.Forms.Button
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents tbDescuentoMuebles As System.Windows.Forms.TextBox
    Friend WithEvents lDescuentoMuebles As System.Windows.Forms.Label
    Friend WithEvents tpConfigPresupuesto As System.Windows.Forms.TabPage
    Friend WithEvents gbConfigPresupuesto As System.Windows.Forms.GroupBox
    Friend WithEvents bGuardarConfigPresupuesto As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents tbMargenElectrodomesticos As System.Windows.Forms.TextBox
    Friend WithEvents lMargenElectrodomesticos As System.Windows.Forms.Label
    Friend WithEvents tbMargenAccesorios As System.Windows.Forms.TextBox
    Friend WithEvents lMargenAccesorios As System.Windows.Forms.Label
    Friend WithEvents tbMargenMuebles As System.Windows.Forms.TextBox
    Friend WithEvents lMargenMuebles As System.Windows.Forms.Label
    Friend WithEvents btnCambiarLogo As System.Windows.Forms.Button
    Friend WithEvents pbLogo As System.Windows.Forms.PictureBox
    Friend WithEvents lTitulo As System.Windows.Forms.Label
    Friend WithEvents gbAccessPresupuesto As System.Windows.Forms.GroupBox
    Friend WithEvents btnAceptarPassPre As System.Windows.Forms.Button
    Friend WithEvents tbPasswordPre As System.Windows.Forms.TextBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents gbAccessPedido As System.Windows.Forms.GroupBox
    Friend WithEvents btnAceptarPassPed As System.Windows.Forms.Button
    Friend WithEvents tbPasswordPed As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnChangePassPed As System.Windows.Forms.Button
    Friend WithEvents btnChangePassPre As System.Windows.Forms.Button
    Friend WithEvents tpConfigComplementos As System.Windows.Forms.TabPage
    Friend WithEvents lMonedaTransporte As Label
    Friend WithEvents tbTransporte As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents tbIVA As TextBox
    Friend WithEvents Label11 As Label
    Friend WithEvents lMonedaInstalacion As Label
    Friend WithEvents tbInstalacion As TextBox
    Friend WithEvents Label15 As Label
    Friend WithEvents bGuardarConfigComplementos As Button
    Friend WithEvents Label7 As Label
    Friend WithEvents tbNotaPresupuesto As TextBox
    Friend WithEvents bHelp As Button
    Friend WithEvents lEquivalenciaMoneda As Label
    Friend WithEvents lEquivalencia As Label
    Friend WithEvents tbEquivalenciaMoneda As TextBox
    Friend WithEvents bGuardarEquivalencia As Button
    Friend WithEvents lCambioOrientativo As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents tbIncrementoVolumen As TextBox
    Friend WithEvents lIncrementoVolumen As Label
End Class
