Partial Class Inicio
    Inherits System.Windows.Forms.Form

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Inicio))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel3 = New BriteNor.PanelNoScrollOnFocus()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button9 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.FullSearchBTN = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ToolStrip2 = New System.Windows.Forms.Panel()
        Me.BURGERMENU_BUTTON_1 = New System.Windows.Forms.PictureBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.DOWNLOADS_BUTTON = New System.Windows.Forms.PictureBox()
        Me.LIST_ACTION_BUTTON = New System.Windows.Forms.PictureBox()
        Me.TAB_HISTORY_BUTTON = New System.Windows.Forms.PictureBox()
        Me.Requisador_Reproductor = New System.Windows.Forms.Timer(Me.components)
        Me.Requisador_Livestreamer = New System.Windows.Forms.Timer(Me.components)
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.Requisador_Descarga_LiveStreamer = New System.Windows.Forms.Timer(Me.components)
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.Requisador_Descarga_YouTube = New System.Windows.Forms.Timer(Me.components)
        Me.Requisador_DescargaLogos = New System.Windows.Forms.Timer(Me.components)
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.ToolStrip1 = New System.Windows.Forms.Panel()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Button11 = New System.Windows.Forms.Button()
        Me.Button10 = New System.Windows.Forms.Button()
        Me.BURGERMENU_BUTTON_2 = New System.Windows.Forms.PictureBox()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.toolstrip3 = New System.Windows.Forms.Panel()
        Me.toolstriplabel5 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.toolstriplabel6 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Requisador_VisorEstadoPlugins = New System.Windows.Forms.Timer(Me.components)
        Me.Ocultar_IconoNotificaciones = New System.Windows.Forms.Timer(Me.components)
        Me.Requisador_Procesos_Reproduccion = New System.Windows.Forms.Timer(Me.components)
        Me.Ocultador_ScrollNavegacion = New System.Windows.Forms.Timer(Me.components)
        Me.Requisador_Perrito = New System.Windows.Forms.Timer(Me.components)
        Me.Requisador_MejoradorAparienciaPestañas = New System.Windows.Forms.Timer(Me.components)
        Me.WAITER_NUEVA_TAREA = New System.Windows.Forms.Timer(Me.components)
        Me.Panel4 = New BriteNor.PELLAREL_FlowPanel()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Panel13 = New System.Windows.Forms.Panel()
        Me.xmas_anim3 = New System.Windows.Forms.PictureBox()
        Me.xmas_anim2 = New System.Windows.Forms.PictureBox()
        Me.xmas_anim1 = New System.Windows.Forms.PictureBox()
        Me.Panel10 = New System.Windows.Forms.Panel()
        Me.jake_anim2 = New System.Windows.Forms.PictureBox()
        Me.jake_anim1 = New System.Windows.Forms.PictureBox()
        Me.Panel12 = New System.Windows.Forms.Panel()
        Me.PictureBox22 = New System.Windows.Forms.PictureBox()
        Me.Panel11 = New System.Windows.Forms.Panel()
        Me.halloween_anim3 = New System.Windows.Forms.PictureBox()
        Me.halloween_anim2 = New System.Windows.Forms.PictureBox()
        Me.halloween_anim1 = New System.Windows.Forms.PictureBox()
        Me.Panel9 = New System.Windows.Forms.Panel()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.PictureBox7 = New System.Windows.Forms.PictureBox()
        Me.PictureBox8 = New System.Windows.Forms.PictureBox()
        Me.PictureBox11 = New System.Windows.Forms.PictureBox()
        Me.PictureBox9 = New System.Windows.Forms.PictureBox()
        Me.PictureBox10 = New System.Windows.Forms.PictureBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.ToolStrip2.SuspendLayout()
        CType(Me.BURGERMENU_BUTTON_1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DOWNLOADS_BUTTON, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LIST_ACTION_BUTTON, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TAB_HISTORY_BUTTON, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.Panel7.SuspendLayout()
        CType(Me.BURGERMENU_BUTTON_2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.toolstrip3.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel13.SuspendLayout()
        CType(Me.xmas_anim3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.xmas_anim2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.xmas_anim1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel10.SuspendLayout()
        CType(Me.jake_anim2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.jake_anim1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel12.SuspendLayout()
        CType(Me.PictureBox22, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel11.SuspendLayout()
        CType(Me.halloween_anim3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.halloween_anim2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.halloween_anim1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel9.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox10, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(50, Byte), Integer))
        Me.Panel1.Controls.Add(Me.Panel3)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.ToolStrip2)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(274, 553)
        Me.Panel1.TabIndex = 0
        Me.Panel1.Visible = False
        '
        'Panel3
        '
        Me.Panel3.AutoScroll = True
        Me.Panel3.Controls.Add(Me.Label12)
        Me.Panel3.Controls.Add(Me.Button4)
        Me.Panel3.Controls.Add(Me.Button9)
        Me.Panel3.Controls.Add(Me.Button3)
        Me.Panel3.Controls.Add(Me.Button8)
        Me.Panel3.Controls.Add(Me.Label14)
        Me.Panel3.Controls.Add(Me.Label7)
        Me.Panel3.Controls.Add(Me.Button2)
        Me.Panel3.Controls.Add(Me.Button7)
        Me.Panel3.Controls.Add(Me.Button6)
        Me.Panel3.Controls.Add(Me.Button5)
        Me.Panel3.Controls.Add(Me.FullSearchBTN)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(0, 114)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(274, 439)
        Me.Panel3.TabIndex = 12
        '
        'Label12
        '
        Me.Label12.AutoEllipsis = True
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label12.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.Label12.ForeColor = System.Drawing.Color.White
        Me.Label12.Location = New System.Drawing.Point(0, 332)
        Me.Label12.Margin = New System.Windows.Forms.Padding(10, 0, 3, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label12.Size = New System.Drawing.Size(253, 43)
        Me.Label12.TabIndex = 33
        Me.Label12.Text = "  Aplicacion"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label12.UseCompatibleTextRendering = True
        '
        'Button4
        '
        Me.Button4.AutoEllipsis = True
        Me.Button4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Button4.FlatAppearance.BorderSize = 0
        Me.Button4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button4.ForeColor = System.Drawing.Color.White
        Me.Button4.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button4.Location = New System.Drawing.Point(0, 291)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(253, 41)
        Me.Button4.TabIndex = 9
        Me.Button4.Text = "Favoritos"
        Me.Button4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button4.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button4.UseCompatibleTextRendering = True
        Me.Button4.UseMnemonic = False
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Button9
        '
        Me.Button9.AutoEllipsis = True
        Me.Button9.Dock = System.Windows.Forms.DockStyle.Top
        Me.Button9.FlatAppearance.BorderSize = 0
        Me.Button9.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button9.ForeColor = System.Drawing.Color.White
        Me.Button9.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button9.Location = New System.Drawing.Point(0, 250)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(253, 41)
        Me.Button9.TabIndex = 12
        Me.Button9.Text = "Plugins"
        Me.Button9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button9.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button9.UseCompatibleTextRendering = True
        Me.Button9.UseMnemonic = False
        Me.Button9.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.AutoEllipsis = True
        Me.Button3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Button3.FlatAppearance.BorderSize = 0
        Me.Button3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button3.ForeColor = System.Drawing.Color.White
        Me.Button3.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button3.Location = New System.Drawing.Point(0, 209)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(253, 41)
        Me.Button3.TabIndex = 10
        Me.Button3.Text = "Listas"
        Me.Button3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button3.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button3.UseCompatibleTextRendering = True
        Me.Button3.UseMnemonic = False
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button8
        '
        Me.Button8.AutoEllipsis = True
        Me.Button8.Dock = System.Windows.Forms.DockStyle.Top
        Me.Button8.FlatAppearance.BorderSize = 0
        Me.Button8.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button8.ForeColor = System.Drawing.Color.White
        Me.Button8.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button8.Location = New System.Drawing.Point(0, 168)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(253, 41)
        Me.Button8.TabIndex = 11
        Me.Button8.Text = "Abrir fuente"
        Me.Button8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button8.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button8.UseCompatibleTextRendering = True
        Me.Button8.UseMnemonic = False
        Me.Button8.UseVisualStyleBackColor = True
        '
        'Label14
        '
        Me.Label14.AutoEllipsis = True
        Me.Label14.BackColor = System.Drawing.Color.Transparent
        Me.Label14.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label14.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label14.ForeColor = System.Drawing.Color.White
        Me.Label14.Location = New System.Drawing.Point(0, 125)
        Me.Label14.Margin = New System.Windows.Forms.Padding(10, 0, 3, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label14.Size = New System.Drawing.Size(253, 43)
        Me.Label14.TabIndex = 34
        Me.Label14.Text = "  Sin resultados"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label14.UseCompatibleTextRendering = True
        Me.Label14.Visible = False
        '
        'Label7
        '
        Me.Label7.AutoEllipsis = True
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label7.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.Label7.ForeColor = System.Drawing.Color.White
        Me.Label7.Location = New System.Drawing.Point(0, 82)
        Me.Label7.Margin = New System.Windows.Forms.Padding(10, 0, 3, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label7.Size = New System.Drawing.Size(253, 43)
        Me.Label7.TabIndex = 28
        Me.Label7.Text = "  Navegar"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label7.UseCompatibleTextRendering = True
        '
        'Button2
        '
        Me.Button2.AutoEllipsis = True
        Me.Button2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Button2.FlatAppearance.BorderSize = 0
        Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button2.ForeColor = System.Drawing.Color.White
        Me.Button2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button2.Location = New System.Drawing.Point(0, 375)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(253, 41)
        Me.Button2.TabIndex = 32
        Me.Button2.Text = "Ayuda"
        Me.Button2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button2.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button2.UseCompatibleTextRendering = True
        Me.Button2.UseMnemonic = False
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button7
        '
        Me.Button7.AutoEllipsis = True
        Me.Button7.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Button7.FlatAppearance.BorderSize = 0
        Me.Button7.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button7.ForeColor = System.Drawing.Color.White
        Me.Button7.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button7.Location = New System.Drawing.Point(0, 416)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(253, 41)
        Me.Button7.TabIndex = 30
        Me.Button7.Text = "Opciones"
        Me.Button7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button7.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button7.UseCompatibleTextRendering = True
        Me.Button7.UseMnemonic = False
        Me.Button7.UseVisualStyleBackColor = True
        '
        'Button6
        '
        Me.Button6.AutoEllipsis = True
        Me.Button6.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Button6.FlatAppearance.BorderSize = 0
        Me.Button6.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button6.ForeColor = System.Drawing.Color.White
        Me.Button6.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button6.Location = New System.Drawing.Point(0, 457)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(253, 41)
        Me.Button6.TabIndex = 31
        Me.Button6.Text = "Acerca"
        Me.Button6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button6.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button6.UseCompatibleTextRendering = True
        Me.Button6.UseMnemonic = False
        Me.Button6.UseVisualStyleBackColor = True
        '
        'Button5
        '
        Me.Button5.AutoEllipsis = True
        Me.Button5.Dock = System.Windows.Forms.DockStyle.Top
        Me.Button5.FlatAppearance.BorderSize = 0
        Me.Button5.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button5.ForeColor = System.Drawing.Color.White
        Me.Button5.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button5.Location = New System.Drawing.Point(0, 41)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(253, 41)
        Me.Button5.TabIndex = 36
        Me.Button5.Text = "Buscar en la barra de navegacion"
        Me.Button5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button5.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button5.UseCompatibleTextRendering = True
        Me.Button5.UseMnemonic = False
        Me.Button5.UseVisualStyleBackColor = True
        Me.Button5.Visible = False
        '
        'FullSearchBTN
        '
        Me.FullSearchBTN.AutoEllipsis = True
        Me.FullSearchBTN.Dock = System.Windows.Forms.DockStyle.Top
        Me.FullSearchBTN.FlatAppearance.BorderSize = 0
        Me.FullSearchBTN.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.FullSearchBTN.ForeColor = System.Drawing.Color.White
        Me.FullSearchBTN.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.FullSearchBTN.Location = New System.Drawing.Point(0, 0)
        Me.FullSearchBTN.Name = "FullSearchBTN"
        Me.FullSearchBTN.Size = New System.Drawing.Size(253, 41)
        Me.FullSearchBTN.TabIndex = 36
        Me.FullSearchBTN.Text = "Buscar en toda la lista"
        Me.FullSearchBTN.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.FullSearchBTN.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.FullSearchBTN.UseCompatibleTextRendering = True
        Me.FullSearchBTN.UseMnemonic = False
        Me.FullSearchBTN.UseVisualStyleBackColor = True
        Me.FullSearchBTN.Visible = False
        '
        'Label3
        '
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label3.Font = New System.Drawing.Font("Segoe UI", 18.0!)
        Me.Label3.Location = New System.Drawing.Point(0, 93)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(274, 21)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "                  "
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.White
        Me.Panel2.Controls.Add(Me.Label8)
        Me.Panel2.Controls.Add(Me.TextBox1)
        Me.Panel2.Controls.Add(Me.Label4)
        Me.Panel2.Controls.Add(Me.Button1)
        Me.Panel2.Controls.Add(Me.Label5)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(0, 64)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(274, 29)
        Me.Panel2.TabIndex = 1
        '
        'Label8
        '
        Me.Label8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label8.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label8.ForeColor = System.Drawing.Color.Gray
        Me.Label8.Location = New System.Drawing.Point(10, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(214, 29)
        Me.Label8.TabIndex = 5
        Me.Label8.Text = "Buscar"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextBox1
        '
        Me.TextBox1.BackColor = System.Drawing.Color.Red
        Me.TextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox1.Location = New System.Drawing.Point(55, 5)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(100, 20)
        Me.TextBox1.TabIndex = 4
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(50, Byte), Integer))
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label4.Font = New System.Drawing.Font("Segoe UI", 18.0!)
        Me.Label4.Location = New System.Drawing.Point(0, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(10, 29)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "                  "
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.Color.White
        Me.Button1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Button1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Button1.FlatAppearance.BorderSize = 0
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button1.Image = CType(resources.GetObject("Button1.Image"), System.Drawing.Image)
        Me.Button1.Location = New System.Drawing.Point(224, 0)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(40, 29)
        Me.Button1.TabIndex = 1
        Me.Button1.UseVisualStyleBackColor = False
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(50, Byte), Integer))
        Me.Label5.Dock = System.Windows.Forms.DockStyle.Right
        Me.Label5.Font = New System.Drawing.Font("Segoe UI", 18.0!)
        Me.Label5.Location = New System.Drawing.Point(264, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(10, 29)
        Me.Label5.TabIndex = 3
        Me.Label5.Text = "                  "
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 18.0!)
        Me.Label1.Location = New System.Drawing.Point(0, 43)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(274, 21)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "                  "
        '
        'ToolStrip2
        '
        Me.ToolStrip2.BackColor = System.Drawing.Color.Transparent
        Me.ToolStrip2.Controls.Add(Me.BURGERMENU_BUTTON_1)
        Me.ToolStrip2.Dock = System.Windows.Forms.DockStyle.Top
        Me.ToolStrip2.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.Size = New System.Drawing.Size(274, 43)
        Me.ToolStrip2.TabIndex = 26
        '
        'BURGERMENU_BUTTON_1
        '
        Me.BURGERMENU_BUTTON_1.BackColor = System.Drawing.Color.Yellow
        Me.BURGERMENU_BUTTON_1.Dock = System.Windows.Forms.DockStyle.Left
        Me.BURGERMENU_BUTTON_1.Location = New System.Drawing.Point(0, 0)
        Me.BURGERMENU_BUTTON_1.Name = "BURGERMENU_BUTTON_1"
        Me.BURGERMENU_BUTTON_1.Size = New System.Drawing.Size(43, 43)
        Me.BURGERMENU_BUTTON_1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.BURGERMENU_BUTTON_1.TabIndex = 31
        Me.BURGERMENU_BUTTON_1.TabStop = False
        '
        'DOWNLOADS_BUTTON
        '
        Me.DOWNLOADS_BUTTON.BackColor = System.Drawing.Color.Yellow
        Me.DOWNLOADS_BUTTON.Dock = System.Windows.Forms.DockStyle.Right
        Me.DOWNLOADS_BUTTON.Location = New System.Drawing.Point(422, 0)
        Me.DOWNLOADS_BUTTON.Name = "DOWNLOADS_BUTTON"
        Me.DOWNLOADS_BUTTON.Size = New System.Drawing.Size(43, 43)
        Me.DOWNLOADS_BUTTON.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.DOWNLOADS_BUTTON.TabIndex = 31
        Me.DOWNLOADS_BUTTON.TabStop = False
        Me.ToolTip1.SetToolTip(Me.DOWNLOADS_BUTTON, "Descargas")
        '
        'LIST_ACTION_BUTTON
        '
        Me.LIST_ACTION_BUTTON.BackColor = System.Drawing.Color.Yellow
        Me.LIST_ACTION_BUTTON.Dock = System.Windows.Forms.DockStyle.Right
        Me.LIST_ACTION_BUTTON.Location = New System.Drawing.Point(465, 0)
        Me.LIST_ACTION_BUTTON.Name = "LIST_ACTION_BUTTON"
        Me.LIST_ACTION_BUTTON.Size = New System.Drawing.Size(43, 43)
        Me.LIST_ACTION_BUTTON.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.LIST_ACTION_BUTTON.TabIndex = 32
        Me.LIST_ACTION_BUTTON.TabStop = False
        Me.ToolTip1.SetToolTip(Me.LIST_ACTION_BUTTON, "Acciones de lista")
        '
        'TAB_HISTORY_BUTTON
        '
        Me.TAB_HISTORY_BUTTON.BackColor = System.Drawing.Color.Yellow
        Me.TAB_HISTORY_BUTTON.Dock = System.Windows.Forms.DockStyle.Left
        Me.TAB_HISTORY_BUTTON.Location = New System.Drawing.Point(44, 0)
        Me.TAB_HISTORY_BUTTON.Name = "TAB_HISTORY_BUTTON"
        Me.TAB_HISTORY_BUTTON.Size = New System.Drawing.Size(43, 43)
        Me.TAB_HISTORY_BUTTON.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.TAB_HISTORY_BUTTON.TabIndex = 29
        Me.TAB_HISTORY_BUTTON.TabStop = False
        Me.ToolTip1.SetToolTip(Me.TAB_HISTORY_BUTTON, "Retroceso")
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'Requisador_DescargaLogos
        '
        Me.Requisador_DescargaLogos.Interval = 1
        '
        'ToolStrip1
        '
        Me.ToolStrip1.BackColor = System.Drawing.Color.FromArgb(CType(CType(110, Byte), Integer), CType(CType(10, Byte), Integer), CType(CType(60, Byte), Integer))
        Me.ToolStrip1.Controls.Add(Me.Panel6)
        Me.ToolStrip1.Controls.Add(Me.Button11)
        Me.ToolStrip1.Controls.Add(Me.DOWNLOADS_BUTTON)
        Me.ToolStrip1.Controls.Add(Me.LIST_ACTION_BUTTON)
        Me.ToolStrip1.Controls.Add(Me.Button10)
        Me.ToolStrip1.Controls.Add(Me.TAB_HISTORY_BUTTON)
        Me.ToolStrip1.Controls.Add(Me.BURGERMENU_BUTTON_2)
        Me.ToolStrip1.Controls.Add(Me.Panel8)
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.Top
        Me.ToolStrip1.Location = New System.Drawing.Point(274, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(508, 43)
        Me.ToolStrip1.TabIndex = 25
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.Panel7)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel6.Location = New System.Drawing.Point(110, 0)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(289, 43)
        Me.Panel6.TabIndex = 5
        '
        'Panel7
        '
        Me.Panel7.AutoSize = True
        Me.Panel7.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Panel7.Controls.Add(Me.Label17)
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel7.Location = New System.Drawing.Point(0, 0)
        Me.Panel7.MinimumSize = New System.Drawing.Size(10, 0)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(112, 43)
        Me.Panel7.TabIndex = 14
        '
        'Label17
        '
        Me.Label17.ForeColor = System.Drawing.Color.White
        Me.Label17.Location = New System.Drawing.Point(9, 13)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(100, 23)
        Me.Label17.TabIndex = 0
        Me.Label17.Text = "PESTAÑAS"
        '
        'Button11
        '
        Me.Button11.AutoSize = True
        Me.Button11.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Button11.Dock = System.Windows.Forms.DockStyle.Right
        Me.Button11.FlatAppearance.BorderSize = 0
        Me.Button11.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button11.ForeColor = System.Drawing.Color.White
        Me.Button11.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button11.Location = New System.Drawing.Point(399, 0)
        Me.Button11.Name = "Button11"
        Me.Button11.Size = New System.Drawing.Size(23, 43)
        Me.Button11.TabIndex = 25
        Me.Button11.Text = ">"
        Me.Button11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button11.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button11.UseCompatibleTextRendering = True
        Me.Button11.UseMnemonic = False
        Me.Button11.UseVisualStyleBackColor = True
        '
        'Button10
        '
        Me.Button10.AutoSize = True
        Me.Button10.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Button10.Dock = System.Windows.Forms.DockStyle.Left
        Me.Button10.FlatAppearance.BorderSize = 0
        Me.Button10.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button10.ForeColor = System.Drawing.Color.White
        Me.Button10.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button10.Location = New System.Drawing.Point(87, 0)
        Me.Button10.Name = "Button10"
        Me.Button10.Size = New System.Drawing.Size(23, 43)
        Me.Button10.TabIndex = 24
        Me.Button10.Text = "<"
        Me.Button10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button10.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button10.UseCompatibleTextRendering = True
        Me.Button10.UseMnemonic = False
        Me.Button10.UseVisualStyleBackColor = False
        '
        'BURGERMENU_BUTTON_2
        '
        Me.BURGERMENU_BUTTON_2.BackColor = System.Drawing.Color.Yellow
        Me.BURGERMENU_BUTTON_2.Dock = System.Windows.Forms.DockStyle.Left
        Me.BURGERMENU_BUTTON_2.Location = New System.Drawing.Point(1, 0)
        Me.BURGERMENU_BUTTON_2.Name = "BURGERMENU_BUTTON_2"
        Me.BURGERMENU_BUTTON_2.Size = New System.Drawing.Size(43, 43)
        Me.BURGERMENU_BUTTON_2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.BURGERMENU_BUTTON_2.TabIndex = 30
        Me.BURGERMENU_BUTTON_2.TabStop = False
        Me.BURGERMENU_BUTTON_2.Visible = False
        '
        'Panel8
        '
        Me.Panel8.BackColor = System.Drawing.Color.Red
        Me.Panel8.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel8.Location = New System.Drawing.Point(0, 0)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(1, 43)
        Me.Panel8.TabIndex = 27
        '
        'toolstrip3
        '
        Me.toolstrip3.BackColor = System.Drawing.Color.FromArgb(CType(CType(180, Byte), Integer), CType(CType(20, Byte), Integer), CType(CType(60, Byte), Integer))
        Me.toolstrip3.Controls.Add(Me.toolstriplabel5)
        Me.toolstrip3.Controls.Add(Me.Label11)
        Me.toolstrip3.Controls.Add(Me.Label2)
        Me.toolstrip3.Controls.Add(Me.toolstriplabel6)
        Me.toolstrip3.Controls.Add(Me.Label9)
        Me.toolstrip3.Controls.Add(Me.Label10)
        Me.toolstrip3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.toolstrip3.Location = New System.Drawing.Point(274, 510)
        Me.toolstrip3.Name = "toolstrip3"
        Me.toolstrip3.Size = New System.Drawing.Size(508, 43)
        Me.toolstrip3.TabIndex = 26
        Me.toolstrip3.Visible = False
        '
        'toolstriplabel5
        '
        Me.toolstriplabel5.AutoEllipsis = True
        Me.toolstriplabel5.BackColor = System.Drawing.Color.Transparent
        Me.toolstriplabel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.toolstriplabel5.Font = New System.Drawing.Font("Segoe UI", 12.0!)
        Me.toolstriplabel5.ForeColor = System.Drawing.Color.White
        Me.toolstriplabel5.Location = New System.Drawing.Point(30, 0)
        Me.toolstriplabel5.Margin = New System.Windows.Forms.Padding(10, 0, 3, 0)
        Me.toolstriplabel5.Name = "toolstriplabel5"
        Me.toolstriplabel5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.toolstriplabel5.Size = New System.Drawing.Size(458, 43)
        Me.toolstriplabel5.TabIndex = 0
        Me.toolstriplabel5.Text = "Cargando"
        Me.toolstriplabel5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.toolstriplabel5.UseCompatibleTextRendering = True
        '
        'Label11
        '
        Me.Label11.BackColor = System.Drawing.Color.Transparent
        Me.Label11.Dock = System.Windows.Forms.DockStyle.Right
        Me.Label11.Font = New System.Drawing.Font("Segoe UI", 18.0!)
        Me.Label11.Location = New System.Drawing.Point(488, 0)
        Me.Label11.MinimumSize = New System.Drawing.Size(0, 43)
        Me.Label11.Name = "Label11"
        Me.Label11.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label11.Size = New System.Drawing.Size(10, 43)
        Me.Label11.TabIndex = 11
        Me.Label11.Text = " "
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label11.UseCompatibleTextRendering = True
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Label2.Font = New System.Drawing.Font("Segoe UI", 18.0!)
        Me.Label2.Location = New System.Drawing.Point(498, 0)
        Me.Label2.MinimumSize = New System.Drawing.Size(0, 43)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(5, 43)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = " "
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label2.UseCompatibleTextRendering = True
        '
        'toolstriplabel6
        '
        Me.toolstriplabel6.AutoSize = True
        Me.toolstriplabel6.BackColor = System.Drawing.Color.Transparent
        Me.toolstriplabel6.Dock = System.Windows.Forms.DockStyle.Left
        Me.toolstriplabel6.Font = New System.Drawing.Font("Segoe UI", 18.0!)
        Me.toolstriplabel6.ForeColor = System.Drawing.Color.White
        Me.toolstriplabel6.Location = New System.Drawing.Point(5, 0)
        Me.toolstriplabel6.MinimumSize = New System.Drawing.Size(0, 43)
        Me.toolstriplabel6.Name = "toolstriplabel6"
        Me.toolstriplabel6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.toolstriplabel6.Size = New System.Drawing.Size(25, 47)
        Me.toolstriplabel6.TabIndex = 8
        Me.toolstriplabel6.Text = "x"
        Me.toolstriplabel6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.toolstriplabel6.UseCompatibleTextRendering = True
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label9.Font = New System.Drawing.Font("Segoe UI", 18.0!)
        Me.Label9.Location = New System.Drawing.Point(0, 0)
        Me.Label9.MinimumSize = New System.Drawing.Size(0, 43)
        Me.Label9.Name = "Label9"
        Me.Label9.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label9.Size = New System.Drawing.Size(5, 43)
        Me.Label9.TabIndex = 4
        Me.Label9.Text = " "
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label9.UseCompatibleTextRendering = True
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.Dock = System.Windows.Forms.DockStyle.Right
        Me.Label10.Font = New System.Drawing.Font("Segoe UI", 18.0!)
        Me.Label10.Location = New System.Drawing.Point(503, 0)
        Me.Label10.MinimumSize = New System.Drawing.Size(0, 43)
        Me.Label10.Name = "Label10"
        Me.Label10.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label10.Size = New System.Drawing.Size(5, 43)
        Me.Label10.TabIndex = 6
        Me.Label10.Text = " "
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label10.UseCompatibleTextRendering = True
        '
        'Requisador_Procesos_Reproduccion
        '
        Me.Requisador_Procesos_Reproduccion.Interval = 5000
        '
        'WAITER_NUEVA_TAREA
        '
        Me.WAITER_NUEVA_TAREA.Interval = 1000
        '
        'Panel4
        '
        Me.Panel4.BackColor = System.Drawing.Color.FromArgb(CType(CType(110, Byte), Integer), CType(CType(10, Byte), Integer), CType(CType(60, Byte), Integer))
        Me.Panel4.Controls.Add(Me.Panel5)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel4.Location = New System.Drawing.Point(274, 43)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(508, 467)
        Me.Panel4.TabIndex = 7
        '
        'Panel5
        '
        Me.Panel5.AutoScroll = True
        Me.Panel5.BackColor = System.Drawing.Color.Black
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel5.Controls.Add(Me.Panel13)
        Me.Panel5.Controls.Add(Me.Panel10)
        Me.Panel5.Controls.Add(Me.Panel12)
        Me.Panel5.Controls.Add(Me.Panel11)
        Me.Panel5.Controls.Add(Me.Panel9)
        Me.Panel5.Controls.Add(Me.Label6)
        Me.Panel5.ForeColor = System.Drawing.Color.White
        Me.Panel5.Location = New System.Drawing.Point(3, 3)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(455, 402)
        Me.Panel5.TabIndex = 27
        Me.Panel5.Visible = False
        '
        'Panel13
        '
        Me.Panel13.Controls.Add(Me.xmas_anim3)
        Me.Panel13.Controls.Add(Me.xmas_anim2)
        Me.Panel13.Controls.Add(Me.xmas_anim1)
        Me.Panel13.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel13.Location = New System.Drawing.Point(0, 319)
        Me.Panel13.Name = "Panel13"
        Me.Panel13.Size = New System.Drawing.Size(453, 57)
        Me.Panel13.TabIndex = 45
        '
        'xmas_anim3
        '
        Me.xmas_anim3.Image = CType(resources.GetObject("xmas_anim3.Image"), System.Drawing.Image)
        Me.xmas_anim3.Location = New System.Drawing.Point(192, 6)
        Me.xmas_anim3.Name = "xmas_anim3"
        Me.xmas_anim3.Size = New System.Drawing.Size(85, 41)
        Me.xmas_anim3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.xmas_anim3.TabIndex = 41
        Me.xmas_anim3.TabStop = False
        Me.xmas_anim3.Visible = False
        '
        'xmas_anim2
        '
        Me.xmas_anim2.Image = CType(resources.GetObject("xmas_anim2.Image"), System.Drawing.Image)
        Me.xmas_anim2.Location = New System.Drawing.Point(101, 6)
        Me.xmas_anim2.Name = "xmas_anim2"
        Me.xmas_anim2.Size = New System.Drawing.Size(85, 41)
        Me.xmas_anim2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.xmas_anim2.TabIndex = 40
        Me.xmas_anim2.TabStop = False
        Me.xmas_anim2.Visible = False
        '
        'xmas_anim1
        '
        Me.xmas_anim1.Image = CType(resources.GetObject("xmas_anim1.Image"), System.Drawing.Image)
        Me.xmas_anim1.Location = New System.Drawing.Point(10, 6)
        Me.xmas_anim1.Name = "xmas_anim1"
        Me.xmas_anim1.Size = New System.Drawing.Size(85, 41)
        Me.xmas_anim1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.xmas_anim1.TabIndex = 39
        Me.xmas_anim1.TabStop = False
        Me.xmas_anim1.Visible = False
        '
        'Panel10
        '
        Me.Panel10.Controls.Add(Me.jake_anim2)
        Me.Panel10.Controls.Add(Me.jake_anim1)
        Me.Panel10.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel10.Location = New System.Drawing.Point(0, 262)
        Me.Panel10.Name = "Panel10"
        Me.Panel10.Size = New System.Drawing.Size(453, 57)
        Me.Panel10.TabIndex = 44
        '
        'jake_anim2
        '
        Me.jake_anim2.Image = CType(resources.GetObject("jake_anim2.Image"), System.Drawing.Image)
        Me.jake_anim2.Location = New System.Drawing.Point(101, 6)
        Me.jake_anim2.Name = "jake_anim2"
        Me.jake_anim2.Size = New System.Drawing.Size(85, 41)
        Me.jake_anim2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.jake_anim2.TabIndex = 40
        Me.jake_anim2.TabStop = False
        Me.jake_anim2.Visible = False
        '
        'jake_anim1
        '
        Me.jake_anim1.Image = CType(resources.GetObject("jake_anim1.Image"), System.Drawing.Image)
        Me.jake_anim1.Location = New System.Drawing.Point(10, 6)
        Me.jake_anim1.Name = "jake_anim1"
        Me.jake_anim1.Size = New System.Drawing.Size(85, 41)
        Me.jake_anim1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.jake_anim1.TabIndex = 39
        Me.jake_anim1.TabStop = False
        Me.jake_anim1.Visible = False
        '
        'Panel12
        '
        Me.Panel12.Controls.Add(Me.PictureBox22)
        Me.Panel12.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel12.Location = New System.Drawing.Point(0, 205)
        Me.Panel12.Name = "Panel12"
        Me.Panel12.Size = New System.Drawing.Size(453, 57)
        Me.Panel12.TabIndex = 43
        '
        'PictureBox22
        '
        Me.PictureBox22.Image = CType(resources.GetObject("PictureBox22.Image"), System.Drawing.Image)
        Me.PictureBox22.Location = New System.Drawing.Point(10, 6)
        Me.PictureBox22.Name = "PictureBox22"
        Me.PictureBox22.Size = New System.Drawing.Size(85, 41)
        Me.PictureBox22.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox22.TabIndex = 39
        Me.PictureBox22.TabStop = False
        Me.PictureBox22.Visible = False
        '
        'Panel11
        '
        Me.Panel11.Controls.Add(Me.halloween_anim3)
        Me.Panel11.Controls.Add(Me.halloween_anim2)
        Me.Panel11.Controls.Add(Me.halloween_anim1)
        Me.Panel11.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel11.Location = New System.Drawing.Point(0, 148)
        Me.Panel11.Name = "Panel11"
        Me.Panel11.Size = New System.Drawing.Size(453, 57)
        Me.Panel11.TabIndex = 42
        '
        'halloween_anim3
        '
        Me.halloween_anim3.Image = CType(resources.GetObject("halloween_anim3.Image"), System.Drawing.Image)
        Me.halloween_anim3.Location = New System.Drawing.Point(192, 6)
        Me.halloween_anim3.Name = "halloween_anim3"
        Me.halloween_anim3.Size = New System.Drawing.Size(85, 41)
        Me.halloween_anim3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.halloween_anim3.TabIndex = 41
        Me.halloween_anim3.TabStop = False
        Me.halloween_anim3.Visible = False
        '
        'halloween_anim2
        '
        Me.halloween_anim2.Image = CType(resources.GetObject("halloween_anim2.Image"), System.Drawing.Image)
        Me.halloween_anim2.Location = New System.Drawing.Point(101, 6)
        Me.halloween_anim2.Name = "halloween_anim2"
        Me.halloween_anim2.Size = New System.Drawing.Size(85, 41)
        Me.halloween_anim2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.halloween_anim2.TabIndex = 40
        Me.halloween_anim2.TabStop = False
        Me.halloween_anim2.Visible = False
        '
        'halloween_anim1
        '
        Me.halloween_anim1.Image = CType(resources.GetObject("halloween_anim1.Image"), System.Drawing.Image)
        Me.halloween_anim1.Location = New System.Drawing.Point(10, 6)
        Me.halloween_anim1.Name = "halloween_anim1"
        Me.halloween_anim1.Size = New System.Drawing.Size(85, 41)
        Me.halloween_anim1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.halloween_anim1.TabIndex = 39
        Me.halloween_anim1.TabStop = False
        Me.halloween_anim1.Visible = False
        '
        'Panel9
        '
        Me.Panel9.Controls.Add(Me.PictureBox1)
        Me.Panel9.Controls.Add(Me.PictureBox3)
        Me.Panel9.Controls.Add(Me.PictureBox7)
        Me.Panel9.Controls.Add(Me.PictureBox8)
        Me.Panel9.Controls.Add(Me.PictureBox11)
        Me.Panel9.Controls.Add(Me.PictureBox9)
        Me.Panel9.Controls.Add(Me.PictureBox10)
        Me.Panel9.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel9.Location = New System.Drawing.Point(0, 43)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(453, 105)
        Me.Panel9.TabIndex = 40
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(10, 54)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(85, 41)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.TabIndex = 29
        Me.PictureBox1.TabStop = False
        Me.PictureBox1.Visible = False
        '
        'PictureBox3
        '
        Me.PictureBox3.Image = CType(resources.GetObject("PictureBox3.Image"), System.Drawing.Image)
        Me.PictureBox3.Location = New System.Drawing.Point(101, 7)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(85, 41)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox3.TabIndex = 30
        Me.PictureBox3.TabStop = False
        Me.PictureBox3.Visible = False
        '
        'PictureBox7
        '
        Me.PictureBox7.Image = CType(resources.GetObject("PictureBox7.Image"), System.Drawing.Image)
        Me.PictureBox7.Location = New System.Drawing.Point(10, 7)
        Me.PictureBox7.Name = "PictureBox7"
        Me.PictureBox7.Size = New System.Drawing.Size(85, 41)
        Me.PictureBox7.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox7.TabIndex = 31
        Me.PictureBox7.TabStop = False
        Me.PictureBox7.Visible = False
        '
        'PictureBox8
        '
        Me.PictureBox8.Image = CType(resources.GetObject("PictureBox8.Image"), System.Drawing.Image)
        Me.PictureBox8.Location = New System.Drawing.Point(101, 55)
        Me.PictureBox8.Name = "PictureBox8"
        Me.PictureBox8.Size = New System.Drawing.Size(85, 41)
        Me.PictureBox8.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox8.TabIndex = 32
        Me.PictureBox8.TabStop = False
        Me.PictureBox8.Visible = False
        '
        'PictureBox11
        '
        Me.PictureBox11.Image = CType(resources.GetObject("PictureBox11.Image"), System.Drawing.Image)
        Me.PictureBox11.Location = New System.Drawing.Point(192, 56)
        Me.PictureBox11.Name = "PictureBox11"
        Me.PictureBox11.Size = New System.Drawing.Size(85, 41)
        Me.PictureBox11.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox11.TabIndex = 35
        Me.PictureBox11.TabStop = False
        Me.PictureBox11.Visible = False
        '
        'PictureBox9
        '
        Me.PictureBox9.Image = CType(resources.GetObject("PictureBox9.Image"), System.Drawing.Image)
        Me.PictureBox9.Location = New System.Drawing.Point(192, 8)
        Me.PictureBox9.Name = "PictureBox9"
        Me.PictureBox9.Size = New System.Drawing.Size(85, 41)
        Me.PictureBox9.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox9.TabIndex = 33
        Me.PictureBox9.TabStop = False
        Me.PictureBox9.Visible = False
        '
        'PictureBox10
        '
        Me.PictureBox10.Image = CType(resources.GetObject("PictureBox10.Image"), System.Drawing.Image)
        Me.PictureBox10.Location = New System.Drawing.Point(283, 8)
        Me.PictureBox10.Name = "PictureBox10"
        Me.PictureBox10.Size = New System.Drawing.Size(85, 41)
        Me.PictureBox10.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox10.TabIndex = 34
        Me.PictureBox10.TabStop = False
        Me.PictureBox10.Visible = False
        '
        'Label6
        '
        Me.Label6.AutoEllipsis = True
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label6.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.Label6.Location = New System.Drawing.Point(0, 0)
        Me.Label6.Margin = New System.Windows.Forms.Padding(10, 0, 3, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label6.Size = New System.Drawing.Size(453, 43)
        Me.Label6.TabIndex = 28
        Me.Label6.Text = "← (30x30) - Iconos genericos - (250x250) ↓"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label6.UseCompatibleTextRendering = True
        '
        'Inicio
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(50, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(782, 553)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.toolstrip3)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.Panel1)
        Me.DoubleBuffered = True
        Me.MinimumSize = New System.Drawing.Size(600, 600)
        Me.Name = "Inicio"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "BriteNor"
        Me.Panel1.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ToolStrip2.ResumeLayout(False)
        CType(Me.BURGERMENU_BUTTON_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DOWNLOADS_BUTTON, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LIST_ACTION_BUTTON, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TAB_HISTORY_BUTTON, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.Panel7.ResumeLayout(False)
        CType(Me.BURGERMENU_BUTTON_2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.toolstrip3.ResumeLayout(False)
        Me.toolstrip3.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.Panel13.ResumeLayout(False)
        CType(Me.xmas_anim3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.xmas_anim2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.xmas_anim1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel10.ResumeLayout(False)
        CType(Me.jake_anim2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.jake_anim1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel12.ResumeLayout(False)
        CType(Me.PictureBox22, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel11.ResumeLayout(False)
        CType(Me.halloween_anim3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.halloween_anim2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.halloween_anim1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel9.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox10, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Private components As System.ComponentModel.IContainer
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ToolStrip2 As System.Windows.Forms.Panel
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Requisador_DescargaLogos As System.Windows.Forms.Timer
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Label6 As System.Windows.Forms.Label
End Class
