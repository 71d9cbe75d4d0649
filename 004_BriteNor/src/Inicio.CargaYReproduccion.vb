' Sets up and runs the main window of a stream and media player: on load it fixes the working
' folder, migrates settings, writes bundled helper programs from embedded resources, draws
' icon-font button images and restores the last visited category. Playback starts Python
' Streamlink or Node processes whose output lines are parsed on the window thread; when a local
' server address appears, a player is launched. Each pair is recorded as "playerPID:helperPID" in
' Lista_Procesos_Reproduccion, which ObtenerPID_PLAYERMASTER searches to find and close the
' player. Helper consoles are closed through PELLAREL_CONSOLE_KILLER, and download rows are kept
' in a list keyed by process id.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Threading
Imports System.IO.Compression
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports System.Drawing.Text
Imports System.Math

Partial Public Class Inicio
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Starts as the executable's folder. In debug mode, Load replaces it with the path stored in
    ''' DEBUG_MODE.txt, and every absolute path built here follows it.
    ''' </summary>
    Public Shared url_trabajo_app As String = Application.StartupPath

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Stopped once a player has been launched or a stream fails, in the output handler below.
    ''' </summary>
    Friend WithEvents Requisador_Reproductor As System.Windows.Forms.Timer
    Friend WithEvents Requisador_Livestreamer As System.Windows.Forms.Timer
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents toolstrip3 As System.Windows.Forms.Panel
    Friend WithEvents toolstriplabel6 As System.Windows.Forms.Label
    Friend WithEvents Button9 As System.Windows.Forms.Button
    ''' <summary>
    ''' Started near the end of Load, after the helpers have been written and unblocked.
    ''' </summary>
    Friend WithEvents Requisador_Procesos_Reproduccion As System.Windows.Forms.Timer
    Friend WithEvents Ocultador_ScrollNavegacion As System.Windows.Forms.Timer
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents FullSearchBTN As System.Windows.Forms.Button
    Friend WithEvents Panel3 As PanelNoScrollOnFocus
    ''' <summary>
    ''' Started together with the loading picture that Load places over the window.
    ''' </summary>
    Friend WithEvents Requisador_Perrito As System.Windows.Forms.Timer
    Friend WithEvents Panel4 As PELLAREL_FlowPanel
    Friend WithEvents Panel7 As System.Windows.Forms.Panel

    Private Sub Inicio_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Any failing statement is skipped and Load goes on; for example, with no command-line
        ' argument the index raises, NEW_Task_Wake stays Nothing and nothing is written.
        On Error Resume Next
        Icon = Drawing.Icon.ExtractAssociatedIcon(Reflection.Assembly.GetExecutingAssembly.Location)
        AllowDrop = True '// Esto permite que la ventana capture los drops aunque los adquiera de items de otros hilos.
        ' Categories stay unclickable until their handlers are attached at the end of Load.
        Panel3.Enabled = False
        Me.KeyPreview = True
        Panel7.Controls.Clear()
        TAB_HISTORY_BUTTON.Show()
        TAB_HISTORY_BUTTON.Hide()
        Panel4.Controls.Clear()
        VisorListasPublico.Controls.Clear()
        VisorListasPublico.Dock = DockStyle.Fill
        VisorListasPublico.AutoScroll = True
        Panel4.Controls.Add(VisorListasPublico)
        ' Every relative path such as "Archivos/..." resolves against the current directory, so
        ' this must run before any file access; DEBUG_MODE.txt itself is therefore looked for in
        ' the startup folder.
        Directory.SetCurrentDirectory(url_trabajo_app)
        '// Ubicar Directorio De Trabajo (para evitar que se almacenen las configuraciones / descargas en otra ruta que no sea la del programa)
        If File.Exists("DEBUG_MODE.txt") Then DEBUG_MODE_ACTIVO = True
        If DEBUG_MODE_ACTIVO Then
            url_trabajo_app = File.ReadAllText("DEBUG_MODE.txt", System.Text.Encoding.UTF8)
            Directory.SetCurrentDirectory(url_trabajo_app)
        End If
        ' Index 0 is the executable path, so index 1 is the first real argument; it is handed on
        ' as a file in Archivos.
        Dim NEW_Task_Wake As String = Environment.GetCommandLineArgs(1)
        If Not String.IsNullOrEmpty(NEW_Task_Wake) Then
            File.WriteAllText("Archivos/NEW_PELLAREL_TASK.PELLAREL", NEW_Task_Wake, System.Text.Encoding.UTF8)
        End If
        '// Soporte de Opciones.PELLAREL actualizando desde la versión 6
        Cambiar_Color_Aplicacion("Original")
        ' Settings migration runs once for each marker value. If Opciones_RESET.PELLAREL holds a number
        ' of 6 or more it is skipped. Otherwise Opciones.PELLAREL is copied to Opciones_BACKUP_6.PELLAREL
        ' and deleted, and 6 is written as the marker. Raising ultimaversion resets settings again
        ' on the next start.
        Dim ultimaversion As Integer = 6
        Dim continuar As Boolean = True
        Dim version As String = LeerSiExiste("Archivos/Opciones_RESET.PELLAREL")
        If IsNumeric(version) Then
            If CType(version, Integer) >= ultimaversion Then
                continuar = False
            End If
        End If
        If continuar Then
            System.IO.File.Copy("Archivos/Opciones.PELLAREL", "Archivos/Opciones_BACKUP_" & ultimaversion & ".PELLAREL")
            BorrarSiExiste("Archivos/Opciones.PELLAREL")
            System.IO.File.WriteAllText("Archivos/Opciones_RESET.PELLAREL", ultimaversion)
        End If
        ' Window is two thirds of the working area of its screen; e.g. 1920 by 1040 gives 1280 by
        ' 693, the Double being rounded on assignment.
        Dim pantalla_actual As Screen = Screen.FromControl(Me)
        Width = pantalla_actual.WorkingArea.Width / 1.5
        Height = pantalla_actual.WorkingArea.Height / 1.5
        CenterToScreen()
        ' The icon colour must be known before the button images are drawn further down, because
        ' they read COLOR_ICONOS_GENERICOS.
        Dim Custom_Color_Setting_key As String = Leer_Settings("Archivos/Opciones.PELLAREL", "PELLAREL_GENERIC_ICONS_COLOR")
        MANEJAR_COLOR_ICONOS_GENERICOS_BYSETTINGS(Custom_Color_Setting_key)
        Dim ESTADO_INICIAL_VENTANA = Leer_Settings("Archivos/Opciones.PELLAREL", "PELLAREL_ESTADO_INICIAL")
        If ESTADO_INICIAL_VENTANA = "Maximizado" Then
            WindowState = FormWindowState.Maximized
        End If
        ' When writing is not possible, the Else branch with the rest of the setup never runs.
        If Averiguar_Permisos_Escritura() = False Then
            MsgBox_Custom.AbrirMsgBox("Error", "Al parecer no hay permisos de escritura." & vbNewLine & "Intenta en otra ruta o ejecuta el programa como administrador.", Me)
            Application.Exit()
            Application.ExitThread()
        Else '// El comprobador de permisos de escritura. De ahí continúa el Load().
            ' The updater executable being present marks the first start after an update: it is
            ' closed and deleted, the last-check date is set far back, and the version text is
            ' shown as a tray notice.
            If File.Exists("MAIN_PELLAREL_UPDATE.exe") Then
                Finalizar_EXE_Especifico("MAIN_PELLAREL_UPDATE", True)
                System.IO.File.Delete("MAIN_PELLAREL_UPDATE.exe")
                EVITAR_DIALOGO_CONFIRMACION_DESCARGA_COMPONENTES_EXTERNOS = True
                Escribir_Settings("Archivos/Opciones.PELLAREL", "AUTO_UPDATES_LASTCHECK", "01/01/1980")
                Dim VERSION_LOCAL As String = File.ReadAllText("Archivos/Updater/BriteNor", System.Text.Encoding.UTF8)
                If Not String.IsNullOrEmpty(VERSION_LOCAL) Then MostrarAvisoBarraNotificaciones("Aviso", "Compilacion actualizada a la version " & VERSION_LOCAL, ToolTipIcon.Info, 3000)
            End If
            ' Each helper is closed, deleted and rewritten from the embedded resource on every
            ' start, so the copy on disk matches this build. If the delete fails, the existing
            ' copy is kept and only unblocked.
            Finalizar_EXE_Especifico("PELLAREL_PLUGINS_PARSER", True)
            BorrarSiExiste("Archivos/PELLAREL_PLUGINS_PARSER.exe")
            If Not File.Exists("Archivos/PELLAREL_PLUGINS_PARSER.exe") Then System.IO.File.WriteAllBytes("Archivos/PELLAREL_PLUGINS_PARSER.exe", My.Resources.PELLAREL_PLUGINS_PARSER)
            If File.Exists("Archivos/PELLAREL_PLUGINS_PARSER.exe") Then FileUnblocker.UnblockFile("Archivos/PELLAREL_PLUGINS_PARSER.exe")
            Finalizar_EXE_Especifico("PELLAREL_CONSOLE_KILLER", True)
            BorrarSiExiste("Archivos/PELLAREL_CONSOLE_KILLER.exe")
            If Not File.Exists("Archivos/PELLAREL_CONSOLE_KILLER.exe") Then System.IO.File.WriteAllBytes("Archivos/PELLAREL_CONSOLE_KILLER.exe", My.Resources.PELLAREL_CONSOLE_KILLER)
            If File.Exists("Archivos/PELLAREL_CONSOLE_KILLER.exe") Then FileUnblocker.UnblockFile("Archivos/PELLAREL_CONSOLE_KILLER.exe")
            ' 7-Zip is unpacked from the embedded zip into Archivos only when missing. If it is
            ' still missing afterwards, the user is told about the framework requirement and Exit
            ' Sub ends Load.
            If Not File.Exists("Archivos/7zip/7za.exe") Then
                System.IO.File.WriteAllBytes("TEMP_7zip.zip", My.Resources._7zip)
                DescomprimirArchivoZIP("TEMP_7zip.zip", Directory.GetCurrentDirectory & "/Archivos")
                System.IO.File.Delete("TEMP_7zip.zip")
            End If
            If File.Exists("Archivos/7zip/7za.exe") Then
                FileUnblocker.UnblockFile("Archivos/7zip/7za.exe")
            Else
                MsgBox("Verifica tener instalado .NET Framework 4.5 o superior.", MsgBoxStyle.Critical, "Error")
                Application.Exit()
                Exit Sub
            End If
            ManejarInicioWindowsBriteNor()
            RevisarHolidays()
            Directory.CreateDirectory("Archivos")
            ' The font is loaded from a file into the private collection, and the first family of
            ' that collection is used for every glyph below.
            System.IO.File.WriteAllBytes("Archivos/MaterialIcons-Regular.ttf", My.Resources.MaterialIcons_Regular)
            CONTENEDOR_FUENTES_CUSTOM.AddFontFile("Archivos/MaterialIcons-Regular.ttf")
            toolstriplabel6.Font = New Font(New FontFamily(CONTENEDOR_FUENTES_CUSTOM.Families(0).Name), 25, FontStyle.Regular)
            ' HtmlDecode turns the numeric entity into the single character that the icon font
            ' draws.
            toolstriplabel6.Text = WebUtility.HtmlDecode("&#xE8FB;")
            Me.PerformLayout()
            BURGERMENU_BUTTON_1.BackColor = New System.Drawing.Color()
            ' Each icon is a font glyph drawn by CrearImageText and fitted by LogoResize. Top-bar
            ' icons use size 50 into 50 by 50; side buttons use 25 into 30 by 30 with a last
            ' argument of 6.
            BURGERMENU_BUTTON_1.Image = LogoResize(CrearImageText(WebUtility.HtmlDecode("&#xE5D2;"), COLOR_ICONOS_GENERICOS, 50), 50, 50, 0)
            BURGERMENU_BUTTON_2.BackColor = New Color()
            BURGERMENU_BUTTON_2.Image = LogoResize(CrearImageText(WebUtility.HtmlDecode("&#xE5D2;"), COLOR_ICONOS_GENERICOS, 50), 50, 50, 0)
            TAB_HISTORY_BUTTON.BackColor = New Color()
            TAB_HISTORY_BUTTON.Image = LogoResize(CrearImageText(WebUtility.HtmlDecode("&#xE5C4;"), COLOR_ICONOS_GENERICOS, 50), 50, 50, 0)
            DOWNLOADS_BUTTON.BackColor = New Color()
            DOWNLOADS_BUTTON.Image = LogoResize(CrearImageText(WebUtility.HtmlDecode("&#xE2C4;"), COLOR_ICONOS_GENERICOS, 50), 50, 50, 0)
            LIST_ACTION_BUTTON.BackColor = New Color()
            LIST_ACTION_BUTTON.Image = LogoResize(CrearImageText(WebUtility.HtmlDecode("&#xE152;"), COLOR_ICONOS_GENERICOS, 50), 50, 50, 0)
            Button8.Image = LogoResize(CrearImageText(WebUtility.HtmlDecode("&#xE63E;"), COLOR_ICONOS_GENERICOS, 25), 30, 30, 6)
            Button3.Image = LogoResize(CrearImageText(WebUtility.HtmlDecode("&#xE2C7;"), COLOR_ICONOS_GENERICOS, 25), 30, 30, 6)
            Button9.Image = LogoResize(CrearImageText(WebUtility.HtmlDecode("&#xE87B;"), COLOR_ICONOS_GENERICOS, 25), 30, 30, 6)
            Button4.Image = LogoResize(CrearImageText(WebUtility.HtmlDecode("&#xE838;"), COLOR_ICONOS_GENERICOS, 25), 30, 30, 6)
            Button2.Image = LogoResize(CrearImageText(WebUtility.HtmlDecode("&#xE887;"), COLOR_ICONOS_GENERICOS, 25), 30, 30, 6)
            Button7.Image = LogoResize(CrearImageText(WebUtility.HtmlDecode("&#xE8B8;"), COLOR_ICONOS_GENERICOS, 25), 30, 30, 6)
            Button6.Image = LogoResize(CrearImageText(WebUtility.HtmlDecode("&#xE8AF;"), COLOR_ICONOS_GENERICOS, 25), 30, 30, 6)
            Button5.Image = LogoResize(CrearImageText(WebUtility.HtmlDecode("&#xE8B6;"), COLOR_ICONOS_GENERICOS, 25), 30, 30, 6)
            FullSearchBTN.Image = LogoResize(CrearImageText(WebUtility.HtmlDecode("&#xE8B6;"), COLOR_ICONOS_GENERICOS, 25), 30, 30, 6)
            ' The search button inside the text box is drawn in black instead of the configurable
            ' icon colour.
            Button1.Image = LogoResize(CrearImageText(WebUtility.HtmlDecode("&#xE8B6;"), Color.Black, 25), 30, 30, 0)
            ' Lets pending paint messages run so the window appears before the remaining slower
            ' setup.
            Application.DoEvents()
            Panel1.Visible = True
            PerritoCargando.SizeMode = PictureBoxSizeMode.Zoom
            PerritoCargando.Dock = DockStyle.Fill
            PerritoCargando_Panel.Controls.Add(PerritoCargando)
            PerritoCargando_Panel.Dock = DockStyle.Fill
            ' Each side is padded by the viewer size divided by 2.5, which leaves a centred area
            ' one fifth as large; e.g. a 1000 by 600 viewer gets padding 400 and 240 and a 200 by
            ' 120 picture.
            PerritoCargando_Panel.Padding = New Padding(VisorListasPublico.Width / 2.5, VisorListasPublico.Height / 2.5, VisorListasPublico.Width / 2.5, VisorListasPublico.Height / 2.5)
            Controls.Add(PerritoCargando_Panel)
            Requisador_Perrito.Start()
            Actualizar_AnimarIndicadorCarga()
            ' Background workers set control properties such as toolstrip3.Visible. With this
            ' check turned off for the whole application, those calls raise no cross-thread
            ' exception.
            Control.CheckForIllegalCrossThreadCalls = False
            VisorListasPublico.AutoScroll = True
            ' Controls with TabStop off are left out of the Tab order, so the Tab key never moves
            ' focus into the three side panels.
            For I As Integer = 0 To Panel1.Controls.Count - 1
                Panel1.Controls(I).TabStop = False
                Panel1.Controls(I).TabIndex = 0
            Next
            For I As Integer = 0 To Panel2.Controls.Count - 1
                Panel2.Controls(I).TabStop = False
                Panel2.Controls(I).TabIndex = 0
            Next
            For I As Integer = 0 To Panel3.Controls.Count - 1
                Panel3.Controls(I).TabStop = False
                Panel3.Controls(I).TabIndex = 0
            Next
            TextBox1.Enabled = False
            ' Runs the resize layout once by hand, since no resize has happened yet.
            Inicio_SizeChanged(Nothing, Nothing)
            If File.Exists("Archivos/Updater/BriteNor") Then version_compilacion = File.ReadAllText("Archivos/Updater/BriteNor", System.Text.Encoding.UTF8)
            Directory.CreateDirectory("Logos")
            Directory.CreateDirectory("Listas")
            Directory.CreateDirectory("Plugins")
            Definir_Tamaño_Items()
            Definir_Estilo_Items()
            AddHandler Button2.MouseUp, AddressOf Categoria_Clickeada
            AddHandler Button6.MouseUp, AddressOf Categoria_Clickeada
            AddHandler Button7.MouseUp, AddressOf Categoria_Clickeada
            ' One handler serves all four focus events of the window.
            AddHandler Me.Activated, AddressOf FixedFocusVisorListasPublico
            AddHandler Me.Deactivate, AddressOf FixedFocusVisorListasPublico
            AddHandler Me.GotFocus, AddressOf FixedFocusVisorListasPublico
            AddHandler Me.LostFocus, AddressOf FixedFocusVisorListasPublico
            Requisador_MejoradorAparienciaPestañas.Start()
            ActualizarArchivadoBarraNavegacion()
            ' The navigation bar auto-hide timer runs only when the setting reads exactly
            ' "Habilitado".
            If Leer_Settings("Archivos/Opciones.PELLAREL", "PELLAREL_AUTOAJUSTAR_BARRA_NAVEGACION") = "Habilitado" Then Ocultador_ScrollNavegacion.Start()
            If Not DEBUG_MODE_ACTIVO Then
                '//// Componentes para Descarga
                BorrarSiExiste("PELLAREL Updater.exe")
                BorrarSiExiste("Plugins/PELLAREL_PLUGIN_UPDATER.dll")
                BorrarSiExiste("Plugins/PELLAREL_PLUGIN_UPDATER.exe")
                ' Outside debug mode the plugin updater is rewritten from the embedded resource on
                ' every start.
                System.IO.File.WriteAllBytes("Plugins/PELLAREL_PLUGIN_UPDATER.exe", My.Resources.PELLAREL_PLUGIN_UPDATER)
            End If
            '//// Componentes opcionales
            Cambiar_Color_Aplicacion(Leer_Settings("Archivos/Opciones.PELLAREL", "PELLAREL_APP_COLOR"))
            Actualizar_BackgroundImageLayout_VisorListasPublico()
            Actualizar_BackgroundImage_VisorListasPublico()
            ' Every executable in both folders is unblocked, covering plugins that were not
            ' written from resources.
            Desbloquear_Todos_Los_EXE(url_trabajo_app & "/Archivos")
            Desbloquear_Todos_Los_EXE(url_trabajo_app & "/Plugins")
            Precargar_Streamlink()
            Requisador_Procesos_Reproduccion.Start()
            AgregarPestaña("Inicio")
            reproductor_esta_cargando = False
            ' The flag is turned on before the direct call, so the tab-change logic runs once for
            ' the new "Inicio" tab.
            HABILITAR_ULTIMA_PESTAÑA_CLICKEADA_TextChanged = True
            ULTIMA_PESTAÑA_CLICKEADA_TextChanged(Nothing, Nothing)
            WAITER_NUEVA_TAREA.Start()
            Dim ULTIMA_CATEGORIA_VISITADA = Leer_Settings("Archivos/Opciones.PELLAREL", "ULTIMA_CATEGORIA_VISITADA")
            ' Every control in Panel3 whose name does not start with "ANCLAJE_" gets the category
            ' handler. Any control whose text equals the saved category receives a simulated left
            ' click, which reopens that category.
            For Each _Control As Control In Panel3.Controls
                If Not _Control.Name.StartsWith("ANCLAJE_") Then AddHandler _Control.MouseUp, AddressOf Categoria_Clickeada
                If _Control.Text = ULTIMA_CATEGORIA_VISITADA Then Categoria_Clickeada(_Control, New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
            Next
            ' Enabled only now, so no category click can reach a handler that is not yet attached.
            Panel3.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Starts Streamlink once, hidden, against a placeholder address and neither waits for it nor
    ''' keeps it. The interpreter path is relative to the current directory, while the script path
    ''' is built from url_trabajo_app.
    ''' </summary>
    Public Function Precargar_Streamlink()
        '// Esto a veces demora un poco, si la pc es lenta, se nota.
        Dim Proceso_Streamlink As New Process
        Proceso_Streamlink.StartInfo.FileName = "Archivos/Python/Python.exe"
        Proceso_Streamlink.StartInfo.Arguments = url_trabajo_app & "/Archivos/Streamlink/Streamlink.py http://example.com"
        Proceso_Streamlink.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        Proceso_Streamlink.StartInfo.CreateNoWindow = True
        Proceso_Streamlink.Start()
    End Function
    ''' <summary>
    ''' Empty or Nothing leaves the color unchanged. The number follows "PELLAREL_CUSTOM_COLOR_", e.g.
    ''' "PELLAREL_CUSTOM_COLOR_-16777216" gives opaque black. Text after the prefix that is not a number
    ''' raises an exception to the caller.
    ''' </summary>
    Public Function MANEJAR_COLOR_ICONOS_GENERICOS_BYSETTINGS(Color_Setting As String)
        If Not String.IsNullOrEmpty(Color_Setting) Then
            ' Any value that is neither "Original" nor prefixed leaves the colour unchanged.
            If Color_Setting = "Original" Then COLOR_ICONOS_GENERICOS = Color.FromArgb(-786310)
            If Color_Setting.StartsWith("PELLAREL_CUSTOM_COLOR_") Then
                ' StartsWith guarantees the prefix is at index 0, so this drops exactly its 22
                ' characters.
                Dim valor_argb As String = Color_Setting.Remove(0, Color_Setting.IndexOf("PELLAREL_CUSTOM_COLOR_") + "PELLAREL_CUSTOM_COLOR_".Length)
                ' The remaining text is converted to Integer on the call, so "-16777216" becomes
                ' that ARGB value.
                COLOR_ICONOS_GENERICOS = Color.FromArgb(valor_argb)
            End If
        End If
    End Function
    ''' <summary>
    ''' Fire and forget: the helper is started with an argument such as "-PID=4120" and not awaited;
    ''' an empty PID starts nothing.
    ''' </summary>
    Public Function CERRAR_PROCESO_SAFE_CTRL_C_BYPID(PID As String)
        '// Para bajar los procesos CLI, es necesario CONSOLE_KILLER debido a que cortar las consolas Python así sin más, cuelgan 
        '// y a veces no terminan por 20 o 30 segundos. Van a quedar en CPU, consumiendo recursos. CONSOLE_KILLER manda un "Ctrl+C" 
        '// a la consola y termina todos los procesos (Tanto el Streamlink.py como el PasarelaHTTP.py) y los puede cerrar antes y 
        '// de forma limpia.
        If Not String.IsNullOrEmpty(PID) Then
            Dim Proceso_Killer As New Process
            Proceso_Killer.StartInfo.FileName = "Archivos/PELLAREL_CONSOLE_KILLER.exe"
            Proceso_Killer.StartInfo.Arguments = "-PID=" & PID
            Proceso_Killer.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            Proceso_Killer.StartInfo.CreateNoWindow = True
            Proceso_Killer.Start()
        End If
    End Function
    ''' <summary>
    ''' Each entry reads "playerPID:helperPIDs", with helpers separated by commas. Players that have
    ''' exited are skipped. The first live player whose list holds the given PID is returned; e.g.
    ''' "5000:6100,6200" with 6200 gives "5000". With no match the function ends without Return and
    ''' yields Nothing.
    ''' </summary>
    Public Function ObtenerPID_PLAYERMASTER(PID__ESCLAVO As String) As String
        If Lista_Procesos_Reproduccion.Count > 0 Then
            For Each Seek As String In Lista_Procesos_Reproduccion
                Dim PID_Reproductor As String = Seek.Remove(Seek.IndexOf(":"))
                Dim This_Process_Has_Exited As Boolean = True
                ' GetProcessById raises when no process has that id, so the exception reaches the
                ' caller.
                This_Process_Has_Exited = Process.GetProcessById(PID_Reproductor).HasExited
                If This_Process_Has_Exited = False Then
                    Dim PIDS_Esclavos As String = Seek.Remove(0, Seek.IndexOf(":") + 1)
                    If PIDS_Esclavos.Contains(",") Then
                        Dim Particionar = PIDS_Esclavos.Split(New String() {","}, StringSplitOptions.None)
                        For Each PID__ In Particionar
                            If PID__ = PID__ESCLAVO Then Return PID_Reproductor
                        Next
                    Else
                        If PIDS_Esclavos = PID__ESCLAVO Then Return PID_Reproductor
                    End If
                End If
            Next
        End If
    End Function
    Public Sub CREAR_ARCHIVO_SI_NO_EXISTE(RUTA As String)
        If Not File.Exists(RUTA) Then System.IO.File.WriteAllText(RUTA, "")
    End Sub
    ''' <summary>
    ''' Drops everything up to the first "&gt;" and then up to the last path separator; e.g.
    ''' "abc&gt;C:\D\video.mp4" gives "video.mp4". When that leaves nothing, the last clicked item's
    ''' URL is used with "/" turned into "\", so "folder/sub/file.torrent" gives "file.torrent".
    ''' </summary>
    Public Function ObtenerNombreItemDescarga(TAG As String) As String
        On Error Resume Next
        If TAG.Contains(">") Then TAG = TAG.Remove(0, TAG.IndexOf(">") + 1)
        If TAG.Contains(IO.Path.DirectorySeparatorChar) Then TAG = TAG.Remove(0, TAG.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)
        If String.IsNullOrWhiteSpace(TAG) Then
            TAG = Leer_TAG_Item(ultimo_item_lista_clickeado.tag, "URL")
            TAG = TAG.Replace("/", "\")
            If TAG.Contains("\") Then TAG = TAG.Remove(0, TAG.LastIndexOf("\") + 1)
        End If
        Return TAG
    End Function
    ''' <summary>
    ''' Invoke runs the update synchronously on the window thread, so monitor threads may call it.
    ''' An empty state or file name leaves that column unchanged.
    ''' </summary>
    Public Sub ActualizarItemDescarga(PID As String, Estado As String, Optional ACTUALIZACION_FILENAME As String = "")
        On Error Resume Next
        '// Para modificar el Item de Descargas desde el Monitor (por ejemplo la cantidad de descargas)
        Me.Invoke(Sub()
                      ' One row a download process, keyed by its PID: name, state, file.
                      Dim Item_Descarga As ListViewItem = Descargas.ListView1.Items(PID)
                      ' A row is created on first sight of a PID, and two blank sub-items are
                      ' added so that columns 1 and 2 exist for the assignments below.
                      If Item_Descarga Is Nothing Then
                          Item_Descarga = Descargas.ListView1.Items.Add(PID, ObtenerNombreItemDescarga(ACTUALIZACION_FILENAME), -1)
                          Item_Descarga.SubItems.AddRange({"", ""})
                      End If
                      If Not String.IsNullOrEmpty(Estado) Then Item_Descarga.SubItems(1).Text = Estado
                      If Not String.IsNullOrEmpty(ACTUALIZACION_FILENAME) Then
                          Item_Descarga.Text = ObtenerNombreItemDescarga(ACTUALIZACION_FILENAME)
                          Item_Descarga.SubItems(2).Text = ACTUALIZACION_FILENAME
                      End If
                  End Sub)
    End Sub
    Public Sub ProcessOutputHandler_Reproduccion(ByVal sendingProcess As System.Diagnostics.Process,
        ByVal outLine As System.Diagnostics.DataReceivedEventArgs)
        On Error Resume Next
        ' Lines arrive on a thread-pool thread and are handled on the window's thread, in order.
        If InvokeRequired Then
            BeginInvoke(New Action(Of Process, DataReceivedEventArgs)(AddressOf ProcessOutputHandler_Reproduccion), sendingProcess, outLine)
            Exit Sub
        End If
        ' An emptied FileName marks a process whose retry has already been started, so any later
        ' lines from it are ignored.
        If String.IsNullOrEmpty(sendingProcess.StartInfo.FileName) Then Exit Sub
        Dim OUTPUT_TEXT As String = outLine.Data
        ' Verb is used as a per-process state flag: empty at first, "listo" once the next line is
        ' expected to carry the server address or once the player has been launched.
        If String.IsNullOrEmpty(sendingProcess.StartInfo.Verb) Then sendingProcess.StartInfo.Verb = ""
        If Not String.IsNullOrEmpty(OUTPUT_TEXT) Then
            ' Logging is local and off; when set to True, each line is appended to
            ' Logs/<process>_<pid>.txt.
            Dim Activar_Log_Procesos_Streaming As Boolean = False
            If Activar_Log_Procesos_Streaming Then
                Directory.CreateDirectory(url_trabajo_app & "/Logs")
                Dim LOG_DIRECTORY As String = url_trabajo_app & "/Logs/" & sendingProcess.ProcessName & "_" & sendingProcess.Id & ".txt"
                CREAR_ARCHIVO_SI_NO_EXISTE(LOG_DIRECTORY)
                Dim writer As New System.IO.StreamWriter(LOG_DIRECTORY, True)
                writer.WriteLine(OUTPUT_TEXT)
                writer.Close()
            End If
            If sendingProcess.StartInfo.FileName.ToLower.EndsWith("python.exe") And sendingProcess.StartInfo.Arguments.Contains("Streamlink.py") Then
                ' This check comes before the one that sets "listo", so the announcement line
                ' itself is never parsed as an address; only the line after it is.
                If sendingProcess.StartInfo.Verb = "listo" Then
                    '// Caso 1) VideoServer
                    sendingProcess.StartInfo.Verb = ""
                    Dim ServerStreaming As String = OUTPUT_TEXT.Remove(0, OUTPUT_TEXT.IndexOf(" "))
                    ServerStreaming = ServerStreaming.Replace(" ", "")
                    Requisador_Livestreamer.Stop()
                    Dim PID_Reproductor As String = LanzarReproductor(ultimo_item_lista_clickeado.text, ServerStreaming, False, True, True, True, True)
                    ' Recorded so the player can later be found from the Streamlink PID by
                    ' ObtenerPID_PLAYERMASTER.
                    Lista_Procesos_Reproduccion.Add(PID_Reproductor & ":" & sendingProcess.Id)
                End If
                If OUTPUT_TEXT.Contains("Starting server, access with one of:") Then sendingProcess.StartInfo.Verb = "listo"
                '// Caso 2) "[Plugin sin soporte]
                If OUTPUT_TEXT.Contains("error: This plugin does not support protected videos, try youtube-dl instead") Then
                    Dim TAG As String = Leer_TAG_Item(ultimo_item_lista_clickeado.tag, "URL")
                    TAG = "PLAYER://" & TAG
                    toolstrip3.Visible = False
                    Requisador_Livestreamer.Stop()
                    Requisador_Reproductor.Stop()
                    Process.GetProcessById(ObtenerPID_PLAYERMASTER(sendingProcess.Id)).Kill()
                    sendingProcess.Kill()
                    reproductor_esta_cargando = False
                    ItemLista_Fake_Click_THREADSAFE(ultimo_item_lista_clickeado.text, TAG, New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
                End If
                '// Caso 3) No Carga / Streamlink.py - https://github.com/streamlink/streamlink/issues/817
                If OUTPUT_TEXT.Contains("Could not open stream") Or OUTPUT_TEXT.Contains("No streams found on this URL") Or OUTPUT_TEXT.Contains("No data returned from stream") Then
                    '// "No streams found on this URL" Es para modificar Youtube.
                    '// "No data returned from stream" Para modificar Live-Stream.co
                    If OUTPUT_TEXT.Contains("Attempted to play a variant playlist, use") Then
                        '// Caso 3-A) Para t13.cl y mega.tv
                        Dim TAG As String = Leer_TAG_Item(ultimo_item_lista_clickeado.tag, "URL")
                        TAG = TAG.Replace("hls://", "hlsvariant://")
                        toolstrip3.Visible = False
                        Requisador_Livestreamer.Stop()
                        Requisador_Reproductor.Stop()
                        Process.GetProcessById(ObtenerPID_PLAYERMASTER(sendingProcess.Id)).Kill()
                        sendingProcess.Kill()
                        reproductor_esta_cargando = False
                        sendingProcess.StartInfo.FileName = ""
                        ItemLista_Fake_Click_THREADSAFE(ultimo_item_lista_clickeado.text, TAG, New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
                    End If
                    ' Runs for every matching failure; in the variant case both processes were
                    ' already killed above, and a failing second Kill is skipped by On Error
                    ' Resume Next.
                    Process.GetProcessById(ObtenerPID_PLAYERMASTER(sendingProcess.Id)).Kill()
                    sendingProcess.Kill()
                End If
            End If
            '//// Acortar URL
            If sendingProcess.StartInfo.FileName.ToLower.EndsWith("node.exe") Then
                If Not sendingProcess.StartInfo.Verb = "listo" Then
                    Dim TAG As String = Leer_TAG_Item(ultimo_item_lista_clickeado.tag, "URL")
                    Dim SUB_PARAMETER As String = ""
                    ' Keeps the subtitle marker from "[SUBTITULO=" up to and including the last
                    ' "]"; e.g. "...[SUBTITULO=C:\s.srt]" gives "[SUBTITULO=C:\s.srt]".
                    If TAG.Contains("[SUBTITULO=") Then
                        SUB_PARAMETER = TAG.Remove(0, TAG.IndexOf("[SUBTITULO="))
                        SUB_PARAMETER = SUB_PARAMETER.Remove(SUB_PARAMETER.LastIndexOf("]")) & "]"
                    End If
                    If OUTPUT_TEXT.Contains("as the network address") Then
                        sendingProcess.StartInfo.Verb = "listo"
                        Dim URL_Peerflix As String = OUTPUT_TEXT.Remove(0, OUTPUT_TEXT.IndexOf("http://"))
                        URL_Peerflix = URL_Peerflix.Remove(URL_Peerflix.LastIndexOf("/") + 1)
                        URL_Peerflix = URL_Peerflix & SUB_PARAMETER '// En caso de reproduccion con subtitulo
                        Requisador_Livestreamer.Stop()
                        ' Same player launch as for Streamlink, except that the last argument is
                        ' False.
                        Dim PID_Reproductor As String = LanzarReproductor(ultimo_item_lista_clickeado.text, URL_Peerflix, False, True, True, True, False)
                        Lista_Procesos_Reproduccion.Add(PID_Reproductor & ":" & sendingProcess.Id)
                        ' Reading is cancelled and the process object disposed, so no further
                        ' output from it is handled here.
                        sendingProcess.CancelErrorRead()
                        sendingProcess.CancelOutputRead()
                        sendingProcess.Dispose()
                    End If

                End If
            End If
        End If
    End Sub

End Class
