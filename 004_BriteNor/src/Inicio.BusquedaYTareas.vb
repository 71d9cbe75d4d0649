' Holds the main form's list search, navigation-bar filter, history back-navigation, status-bar
' task cancelling, process polling and settings writing. Searches run on the UI thread and change
' Visible on the controls already in VisorListasPublico or Panel3; they do nothing while a player
' load, HTML download, plugin job or list worker is running. The shared flag
' reproductor_esta_cargando marks that a task is in progress: the polling timers set it while a
' process starts, and the status-label click handler clears it when a task is cancelled.
' Navigation goes through ItemLista_Fake_Click_THREADSAFE with a synthetic left-click, both for
' history entries and for the updater. A downloaded list is checked for an #EXTM3U header before
' it is handed to BW_CargarCodigo_Lista.
Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Xml
Partial Public Class Inicio
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Requisador_VisorEstadoPlugins As System.Windows.Forms.Timer
    ''' <summary>
    ''' Shown by BUSCAR_EN_BARRA_NAVEGACION when no navigation button matches, and hidden again by
    ''' both search routines.
    ''' </summary>
    Friend WithEvents Label14 As System.Windows.Forms.Label

    'debug_mode desactiva la busqueda de actualizaciones automaticas al inicio.
    Dim ultima_lista_clickeada_nombre As String

#Region "Cosas de texto"
    ''' <summary>
    ''' Walks every subfolder of ruta and unblocks each file whose extension is .exe in any letter
    ''' case. It skips any executable whose name contains this program's own base name, so with
    ''' App.exe running, App.exe and App_old.exe are left alone. No value is ever returned. A
    ''' missing folder throws instead of returning silently.
    ''' </summary>
    Public Function Desbloquear_Todos_Los_EXE(ruta As String)
        Dim Carpeta As New DirectoryInfo(ruta)
        If Carpeta.Exists Then
            For Each file As System.IO.FileInfo In Carpeta.GetFiles("*", SearchOption.AllDirectories).Where(Function(f) f.Extension.ToLower = ".exe")
                ' Takes the text after the last directory separator in the running executable's
                ' path, then cuts it at the last dot to get the base name.
                Dim EXE_NAME As String = Application.ExecutablePath.Remove(0, Application.ExecutablePath.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)
                EXE_NAME = EXE_NAME.Remove(EXE_NAME.LastIndexOf("."))
                If Not file.Name.ToLower.Contains(EXE_NAME.ToLower) Then
                    FileUnblocker.UnblockFile(file.FullName)
                End If
            Next
        Else
            Throw New DirectoryNotFoundException("El directorio donde se necesita desbloquear archivos no existe :(")
        End If
    End Function 'Desbloqueador 
#End Region

    ''' <summary>
    ''' Background workers call this to add list items. Off the UI thread it re-invokes itself
    ''' through Invoke with the same argument, so the add always runs on the thread that owns
    ''' VisorListasPublico.
    ''' </summary>
    Public Sub Agregar_Item_Lista_Canales_DesdeBW(ObjectToAdd As Object)
        If InvokeRequired Then
            Dim args() As Object = {[ObjectToAdd]}
            Invoke(New AddToControlDelegate(AddressOf Agregar_Item_Lista_Canales_DesdeBW), args)
        Else
            VisorListasPublico.Controls.Add([ObjectToAdd])
            ' A Form added as a child control is not drawn until Show is called, so forms are
            ' shown right after they are added.
            If TypeOf ObjectToAdd Is Form Then
                CType([ObjectToAdd], Form).Show()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keeps the layout in step with the window size. Maximizing records that a maximize is needed.
    ''' Returning to Normal clears that flag, but only when NEW_INSTANCE_RESTORE_SENDED is False.
    ''' </summary>
    Private Sub Inicio_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        If Me.WindowState = FormWindowState.Maximized Then
            LAST_MAXIMIZE_ORDER_REQUIRED = True
        End If
        If Me.WindowState = FormWindowState.Normal And NEW_INSTANCE_RESTORE_SENDED = False Then
            LAST_MAXIMIZE_ORDER_REQUIRED = False
        End If
        ' Below 800 pixels wide the side panel takes the whole client area (immersive mode).
        ' Otherwise it gets a fixed width of 274.
        If Me.Width < 800 Then
            modo_inmersivo_activado = True
            Panel1.Size = New Point(Me.ClientRectangle.Width, Me.ClientRectangle.Height)
        Else
            modo_inmersivo_activado = False
            Panel1.Size = New Point(274, Me.ClientRectangle.Height)
        End If
        TextBox1.BackColor = Color.White
        TextBox1.Location = New Point(Label4.Width, 0)
        Dim margin_left As Integer = 5
        ' The search box fills the space between Label4 and Button1, minus a 5-pixel margin.
        TextBox1.Size = New Point((Button1.Location.X - Label4.Width) - margin_left, Panel2.Height)
        ' Moves the box right by the margin and centres it vertically. For example, a Panel2
        ' height of 30 and a box height of 20 give a Y of 5. Passing BoundsSpecified.Location
        ' keeps the size set just above.
        TextBox1.SetBounds(TextBox1.Location.X + margin_left, (Panel2.ClientSize.Height - TextBox1.Height) / 2, 0, 0, BoundsSpecified.Location)
        AcomodarNavegacionPestañas()
    End Sub

    ''' <summary>
    ''' The Random instance is Static, so it is created once and reused. Fresh instances made in
    ''' quick succession could repeat the same colours. The upper bound of Random.Next is exclusive,
    ''' so each channel ranges from 0 to 254.
    ''' </summary>
    Public Function RandomRGBColor() As Color
        Static Generador As Object = New Random
        Return Color.FromArgb(255, Generador.Next(0, 255), Generador.Next(0, 255), Generador.Next(0, 255))
    End Function

    ''' <summary>
    ''' Replaces only lowercase accented vowels, so callers lowercase the text first. For example,
    ''' "Canción" lowercased becomes "canción", which this returns as "cancion". Uppercase accented
    ''' letters and ñ are left unchanged.
    ''' </summary>
    Public Function QuitarAcentos(STR As String) As String
        Dim Texto As String = STR
        Texto = Texto.Replace("á", "a")
        Texto = Texto.Replace("é", "e")
        Texto = Texto.Replace("í", "i")
        Texto = Texto.Replace("ó", "o")
        Texto = Texto.Replace("ú", "u")
        Texto = Texto.Replace("ü", "u")
        Return Texto
    End Function

#Region "Busqueda"
    ''' <summary>
    ''' Filters the current list in place by hiding the items that don't match. The optional
    ''' reiniciar argument clears the search term, and because every string contains "", every item
    ''' becomes visible again. On Error Resume Next lets a failing step continue with the next
    ''' statement instead of aborting the filter.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs, Optional reiniciar As Boolean = False) Handles Button1.Click
        On Error Resume Next
        VisorListasPublico.Focus()
        Application.DoEvents()
        ' The filter is skipped while a player load, HTML download, plugin job or list worker is
        ' running, since those may be adding or replacing items.
        If reproductor_esta_cargando = False And Descargador_HTML.IsBusy = False And BW_Plugins.IsBusy = False And BW_CargarCodigo_Lista.IsBusy = False Then
            VisorListasPublico.SuspendLayout()
            Dim Palabra_Buscar As String = QuitarAcentos(TextBox1.Text.ToLower)
            Dim Contador_ITEMS_OCULTADOS As Integer = 0
            If reiniciar Then
                Palabra_Buscar = ""
            End If
            ' Makes all navigation-bar entries visible again before the list is filtered.
            For index As Integer = 0 To Panel3.Controls.Count - 1
                Panel3.Controls(index).Visible = True
            Next
            Label14.Hide()
            Dim Forzar_Ocultar_Resultados As Boolean = False
            Dim Habia_Item_Sin_Resultados As Boolean = False
            For index As Integer = 0 To VisorListasPublico.Controls.Count - 1
                'En vez de buscar por el numero de items, buscamos por nombre. NO QUITAR ESPACIO.
                If VisorListasPublico.Controls(index).Text = "No se encontraron resultados" Then
                    Habia_Item_Sin_Resultados = True
                    ' An existing "no results" item is removed unless the current history URL
                    ' carries the full-search marker. In that case it is kept, and it is filtered
                    ' like any other item.
                    If Obtener_URL_Historial(False).Contains("[PELLAREL_LIST_SELECTED_FULLSEARCH]") = False Then
                        Forzar_Ocultar_Resultados = True
                        VisorListasPublico.Controls.Remove(VisorListasPublico.Controls(index))
                    End If
                End If
                If QuitarAcentos(VisorListasPublico.Controls(index).Text.ToLower).Contains(Palabra_Buscar) = True Then
                    VisorListasPublico.Controls(index).Visible = True
                Else
                    Contador_ITEMS_OCULTADOS += 1
                    VisorListasPublico.Controls(index).Visible = False
                End If
            Next
            ' A placeholder is added only when every item is hidden and the list is not empty. It
            ' is skipped when a "no results" item was found and kept, so the list never gets a
            ' second one.
            If Contador_ITEMS_OCULTADOS = VisorListasPublico.Controls.Count Then
                If VisorListasPublico.Controls.Count > 0 Then
                    If Not (Habia_Item_Sin_Resultados And Not Forzar_Ocultar_Resultados) Then
                        AgregarItem_ListaActual("No se encontraron resultados", "PELLAREL_NULL", CrearImageText(WebUtility.HtmlDecode("&#xE000;"), COLOR_ICONOS_GENERICOS, 100), Nothing, Nothing, Nothing, Nothing, Nothing)
                    End If
                End If
            End If
            Button5.Hide()
            FullSearchBTN.Hide()
            VisorListasPublico.ResumeLayout()
            If modo_inmersivo_activado Then
                Label2_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Filters the navigation bar (Panel3) using the same accent- and case-insensitive containment
    ''' rule as the list search. Only top-docked buttons are filtered, and Button5 is excluded. The
    ''' function returns no value.
    ''' </summary>
    Public Function BUSCAR_EN_BARRA_NAVEGACION()
        On Error Resume Next
        Panel3.SuspendLayout()
        Dim Palabra_Buscar As String = QuitarAcentos(TextBox1.Text.ToLower)
        Dim Contador_ITEMS_OCULTADOS As Integer = 0
        Dim Contador_ITEMS_VISIBLES As Integer = 0
        For index As Integer = 0 To Panel3.Controls.Count - 1
            If TypeOf Panel3.Controls(index) Is Button Then
                If Not Panel3.Controls(index).Name = "Button5" Then
                    If Panel3.Controls(index).Dock = DockStyle.Top Then
                        Application.DoEvents()
                        If QuitarAcentos(Panel3.Controls(index).Text.ToLower).Contains(Palabra_Buscar) = True Then
                            Panel3.Controls(index).Visible = True
                            Contador_ITEMS_VISIBLES += 1
                        Else
                            Contador_ITEMS_OCULTADOS += 1
                            Panel3.Controls(index).Visible = False
                        End If
                    End If
                End If
            End If
        Next
        ' Label14 acts as the empty-result notice for the navigation bar.
        If Contador_ITEMS_VISIBLES = 0 Then
            Label14.Show()
        Else
            Label14.Hide()
        End If
        Button5.Hide()
        FullSearchBTN.Hide()
        Panel3.ResumeLayout()
        If Panel1.Visible = False Then
            Label7_Click(Nothing, Nothing)
        End If
        ' Scrolls the bar back to the top and resets the hover state and timeout, so the filtered
        ' buttons are shown from the start.
        Panel3.VerticalScroll.Value = 0
        UltimoEstado_Mouse_BarraNavegacion = "scroll"
        UltimoEstado_BarraNavegacion_Timeout = 0
    End Function
#End Region

#Region "Lanzadores de programa (de funciones) y el requisador de reproductor"

    ''' <summary>
    ''' Polls the player process while it starts up. If the process has exited, playback failed, so
    ''' an error is shown and the busy flag is cleared. Until the process has a main window handle,
    ''' the status strip shows a loading message and the busy flag stays set. Once the window
    ''' exists, it is brought to the front, polling stops and the Process object is disposed.
    ''' </summary>
    Private Sub Requisador_Reproductor_Tick(sender As Object, e As EventArgs) Handles Requisador_Reproductor.Tick
        On Error Resume Next
        If MPV_Player.HasExited = True Then
            toolstrip3.Visible = False
            Requisador_Reproductor.Stop()
            MsgBox_Custom.AbrirMsgBox("Error", "Error de reproduccion." & vbCrLf & "Es posible que el enlace tenga un problema.", Me)
            reproductor_esta_cargando = False
            Exit Sub
        End If
        If MPV_Player.MainWindowHandle = 0 Then
            toolstrip3.Visible = True
            toolstriplabel5.Text = "Cargando reproductor"
            reproductor_esta_cargando = True
        Else
            AppActivate(MPV_Player.Id)
            toolstrip3.Visible = False
            Requisador_Reproductor.Stop()
            MPV_Player.Dispose()
            reproductor_esta_cargando = False
        End If
    End Sub
#End Region

#Region "Detector de tarea en segundo plano"

    ''' <summary>
    ''' A left click on the status label cancels whatever task its text names. The checks are
    ''' independent Ifs, so one label text can trigger more than one branch. For example,
    ''' "Descargando lista…" matches both the list-download branch and the "Descargando " branch.
    ''' The plugin branches exit early.
    ''' </summary>
    Private Sub ToolStripLabel5_MouseUp(sender As Object, e As MouseEventArgs) Handles toolstriplabel5.MouseUp
        On Error Resume Next
        If HABILITAR_ULTIMA_PESTAÑA_CLICKEADA_TextChanged = True Then
            If e.Button = Windows.Forms.MouseButtons.Left Then

                If toolstriplabel5.Text = "Cargando Plugin" Or toolstriplabel5.Tag = "PLUGIN_STATE" Then
                    ' The working directory is reset both before and after the plugin process is
                    ' killed.
                    Directory.SetCurrentDirectory(url_trabajo_app)
                    BW_Plugins.CancelImmediately()
                    Requisador_VisorEstadoPlugins.Stop()
                    toolstriplabel5.Tag = ""
                    PLUGINS_PARSER_PROCESS.Kill()
                    Directory.SetCurrentDirectory(url_trabajo_app)
                    toolstrip3.Visible = False
                    reproductor_esta_cargando = False
                    Exit Sub
                End If
                If toolstriplabel5.Text.StartsWith("Descargando EPG") Or toolstriplabel5.Text = "Obteniendo EPG" Then
                    Descargador_HTML.CancelAsync()
                    BW_EPG.CancelImmediately()
                    XML_Reader.Close()
                    toolstrip3.Visible = False
                    reproductor_esta_cargando = False
                End If
                If toolstriplabel5.Text = "Cargando lista" Or toolstriplabel5.Text.StartsWith("Filtrando lista") Then
                    BW_CargarCodigo_Lista.CancelImmediately()
                    VisorListasPublico.Enabled = True
                    VisorListasPublico.ResumeLayout()
                    toolstrip3.Visible = False
                    reproductor_esta_cargando = False
                End If
                If toolstriplabel5.Text = "Cargando Plugins" Then
                    BW_Plugins.CancelImmediately()
                    PLUGINS_PARSER_PROCESS.Kill()
                    VisorListasPublico.Enabled = True
                    VisorListasPublico.ResumeLayout()
                    toolstrip3.Visible = False
                    reproductor_esta_cargando = False
                    Exit Sub
                End If
                If toolstriplabel5.Text = "Cargando reproductor" Then
                    MPV_Player.Kill()
                End If
                If toolstriplabel5.Text.StartsWith("Analizando datos externos") Then
                    BW_TRANSISTOR_REPRODUCCION_LS_YTDL.CancelImmediately()
                    Descargador_HTML.CancelAsync()
                    toolstrip3.Visible = False
                    reproductor_esta_cargando = False
                End If
                If toolstriplabel5.Text = "Cargando Streamlink" Or toolstriplabel5.Text = "Cargando YouTube-DL" Or toolstriplabel5.Text.Contains("Descargando ") Then
                    CERRAR_PROCESO_SAFE_CTRL_C_BYPID(CType(Livestreamer.Id, String))
                    Livestreamer.Dispose()
                End If

                If toolstriplabel5.Text = "Cargando busqueda" Then
                    Descargador_HTML.CancelAsync()
                    toolstrip3.Visible = False
                End If

                If toolstriplabel5.Text.StartsWith("Descargando lista") Then
                    Descargador_HTML.CancelAsync()
                    toolstrip3.Visible = False
                End If

                If toolstriplabel5.Text = "Orden enviada (proceso en ejecucion)" Then
                    CERRAR_PROCESO_SAFE_CTRL_C_BYPID(CType(Livestreamer.Id, String))
                    Livestreamer.Dispose()
                    toolstrip3.Visible = False
                End If

                'El reproductor se extingue automaticamente, no hay que preocuparse de el.
                reproductor_esta_cargando = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs when the last-clicked tab text changes. It shows the history button only when there is
    ''' more than one history entry. When nothing is busy, it then handles the first-run component
    ''' install and the periodic update check. The debug flag turns both of these off.
    ''' </summary>
    Private Sub ULTIMA_PESTAÑA_CLICKEADA_TextChanged(sender As Object, e As EventArgs)
        If HABILITAR_ULTIMA_PESTAÑA_CLICKEADA_TextChanged Then
            If Historial_Navegacion.Items.Count > 1 Then TAB_HISTORY_BUTTON.Show() Else TAB_HISTORY_BUTTON.Hide()
            AcomodarNavegacionPestañas()
            If reproductor_esta_cargando = False And Descargador_HTML.IsBusy = False And BW_Plugins.IsBusy = False And BW_CargarCodigo_Lista.IsBusy = False Then
                If Historial_Navegacion.Items.Count > 0 Then
                    If TAB_HISTORY_BUTTON.Visible = False And Historial_Navegacion.Items.Count > 1 And ULTIMA_PESTAÑA_CLICKEADA.Text.Contains("Cargando ") = False Then
                        ULTIMA_PESTAÑA_CLICKEADA.Text = ULTIMA_PESTAÑA_CLICKEADA.Text
                    End If
                End If
            End If
            If reproductor_esta_cargando = False And Descargador_HTML.IsBusy = False And BW_Plugins.IsBusy = False And BW_CargarCodigo_Lista.IsBusy = False Then
                If DEBUG_MODE_ACTIVO = False Then
                    ' If the install marker file is missing, components must be installed before
                    ' the program can be used. The busy flag is set while the dialog is open,
                    ' which blocks other actions.
                    If File.Exists("Archivos/Updater/FULL_INSTALLED") = False Then
                        reproductor_esta_cargando = True
                        Dim Instalar_Ffmpeg_MediaInfo_MSVCR_Y_UPDATER As DialogResult = DialogResult.No
                        ' A pending request can skip the dialog once: the flag is cleared and the
                        ' answer is taken as Yes.
                        If EVITAR_DIALOGO_CONFIRMACION_DESCARGA_COMPONENTES_EXTERNOS Then
                            EVITAR_DIALOGO_CONFIRMACION_DESCARGA_COMPONENTES_EXTERNOS = False
                            Instalar_Ffmpeg_MediaInfo_MSVCR_Y_UPDATER = DialogResult.Yes
                        Else
                            Instalar_Ffmpeg_MediaInfo_MSVCR_Y_UPDATER = MsgBox_YesNo_Custom.AbrirMsgBox("Aviso", "Se procedera a descargar los componentes necesarios." & vbCrLf & "¿Continuar?", Me)
                        End If
                        If Instalar_Ffmpeg_MediaInfo_MSVCR_Y_UPDATER = Windows.Forms.DialogResult.Yes Then
                            reproductor_esta_cargando = False
                            INITIAL_UPDATES_CHECK_LAUNCHED = True
                            ItemLista_Fake_Click_THREADSAFE("PELLAREL Updater", "PELLAREL_PLUGIN_UPDATER://BUSCAR_ACTUALIZACIONES://SAFE", New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
                        Else
                            ' Declining the component download closes the application.
                            Application.Exit()
                        End If
                        Exit Sub
                    End If
                End If
                If reproductor_esta_cargando = False And Descargador_HTML.IsBusy = False And BW_Plugins.IsBusy = False And BW_CargarCodigo_Lista.IsBusy = False Then
                    If UPDATES_CHECK_LAUNCHED = False And DEBUG_MODE_ACTIVO = False Then
                        UPDATES_CHECK_LAUNCHED = True
                        Dim Intervalo_Busqueda_updates As String = Leer_Settings("Archivos/Opciones.PELLAREL", "AUTO_UPDATES_INTERVAL")
                        Dim FECHA_ACTUAL As String = Date.Now.ToString("MM/dd/yyyy")
                        Dim FECHA_ULTIMO_CHEQUEO As String = Leer_Settings("Archivos/Opciones.PELLAREL", "AUTO_UPDATES_LASTCHECK")
                        ' Both dates are parsed as en-US. This matches the MM/dd/yyyy format
                        ' written back at the update check.
                        Dim LAST_CHECK_DATE_OBJECT As DateTime = DateTime.Parse(FECHA_ULTIMO_CHEQUEO, New System.Globalization.CultureInfo("en-US"))
                        Dim CURRENT_DATE_OBJECT As DateTime = DateTime.Parse(FECHA_ACTUAL, New System.Globalization.CultureInfo("en-US"))
                        Dim DIAS_DESDE_ULTIMA_BUSQUEDA As Long = DateDiff(DateInterval.Day, LAST_CHECK_DATE_OBJECT, CURRENT_DATE_OBJECT, FirstDayOfWeek.Sunday)
                        Dim PASAR_A_REVISAR_ACTUALIZACIONES As Boolean = False
                        ' A negative difference means the stored date is after today, so a check
                        ' is forced. Otherwise "1 dia" needs at least 1 day and "1 semana" at
                        ' least 7. For example, with a last check on 03/01 and today 03/05 the
                        ' difference is 4, so only "1 dia" triggers a check. Any other interval
                        ' value never triggers one.
                        If DIAS_DESDE_ULTIMA_BUSQUEDA < 0 Then
                            PASAR_A_REVISAR_ACTUALIZACIONES = True
                        Else
                            If Intervalo_Busqueda_updates = "1 dia" And DIAS_DESDE_ULTIMA_BUSQUEDA >= 1 Then
                                PASAR_A_REVISAR_ACTUALIZACIONES = True
                            End If
                            If Intervalo_Busqueda_updates = "1 semana" And DIAS_DESDE_ULTIMA_BUSQUEDA >= 7 Then
                                PASAR_A_REVISAR_ACTUALIZACIONES = True
                            End If
                        End If
                        If PASAR_A_REVISAR_ACTUALIZACIONES Then
                            ' The new check date is saved before the updater starts.
                            Escribir_Settings("Archivos/Opciones.PELLAREL", "AUTO_UPDATES_LASTCHECK", FECHA_ACTUAL)
                            INITIAL_UPDATES_CHECK_LAUNCHED = True
                            ItemLista_Fake_Click_THREADSAFE("PELLAREL Updater", "PELLAREL_PLUGIN_UPDATER://BUSCAR_ACTUALIZACIONES://SAFE", New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A left click goes back one step: if more than one entry exists, the newest is dropped, then
    ''' the program navigates to the entry that is now last. A right click opens a picker over the
    ''' history instead.
    ''' </summary>
    Private Sub ULTIMA_PESTAÑA_HISTORIAL_CLICKEADA_MouseUp(sender As Object, e As MouseEventArgs) Handles TAB_HISTORY_BUTTON.MouseUp
        On Error Resume Next
        Dim Lista_Historial_localstring As String
        If reproductor_esta_cargando = False And Descargador_HTML.IsBusy = False And BW_CargarCodigo_Lista.IsBusy = False Then
            If Historial_Navegacion.Items.Count > 0 Then
                If e.Button = Windows.Forms.MouseButtons.Left Then
                    If TAB_HISTORY_BUTTON.Visible Then
                        If Historial_Navegacion.Items.Count > 1 Then
                            Historial_Navegacion.Items.Remove(Historial_Navegacion.Items(Historial_Navegacion.Items.Count - 1))
                        End If
                        ItemLista_Fake_Click_THREADSAFE(Obtener_Nombre_Historial(), Obtener_URL_Historial(False), New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
                    End If
                End If

                If e.Button = Windows.Forms.MouseButtons.Right Then
                    VisorListasPublico.Focus()
                    ' Keeps only the 12 newest entries by removing the oldest ones.
                    Do Until Historial_Navegacion.Items.Count < 13
                        Historial_Navegacion.Items.RemoveAt(0)
                    Loop
                    ' Lists the entries from newest to oldest as "index: name", leaving out the
                    ' last entry, which is the current page. Each name is the text before the
                    ' history-URL marker.
                    For index = Historial_Navegacion.Items.Count - 1 To 0 Step -1
                        If index <> Historial_Navegacion.Items.Count - 1 Then
                            Dim Linea_Historial As String = Historial_Navegacion.Items(index)
                            Linea_Historial = Linea_Historial.Remove(Linea_Historial.IndexOf(",PELLAREL_HISTORY_URL://"))
                            Linea_Historial = index & ": " & Linea_Historial
                            Lista_Historial_localstring &= Linea_Historial & vbCrLf
                        End If
                    Next
                    Lista_Historial_localstring = Lista_Historial_localstring.Remove(Lista_Historial_localstring.Length - 1)
                    If String.IsNullOrEmpty(Lista_Historial_localstring) Then Exit Sub
                    Dim Entrada_Elegida As String = MenuAccionesSimples.AbrirInputBox("¿Donde volvemos?", Lista_Historial_localstring, Nothing, Me)
                    If String.IsNullOrEmpty(Entrada_Elegida) = False Then
                        ' The index typed before ": " in the chosen line is used directly as a
                        ' position in Historial_Navegacion.
                        Dim Indice_Elegido As String = Entrada_Elegida.Remove(Entrada_Elegida.IndexOf(": "))
                        Dim Entrada_Historial_Elegida As String = Historial_Navegacion.Items(Indice_Elegido)
                        For index = 0 To Historial_Navegacion.Items.Count - 1
                            If index = Indice_Elegido Then
                                ' Truncates the history so its count equals the chosen index,
                                ' which also removes the chosen entry. For example, with 5
                                ' entries, choosing "2: X" leaves entries 0 and 1. The program
                                ' then navigates to X's URL, taken from the text after the marker.
                                Do Until Historial_Navegacion.Items.Count = Indice_Elegido
                                    Historial_Navegacion.Items.RemoveAt(Historial_Navegacion.Items.Count - 1)
                                Loop
                                Dim ITEM_NAME As String = Entrada_Elegida.Remove(0, Entrada_Elegida.IndexOf(": ") + 2)
                                Dim ITEM_URL As String = Entrada_Historial_Elegida.Remove(0, Entrada_Historial_Elegida.IndexOf(",PELLAREL_HISTORY_URL://") + ",PELLAREL_HISTORY_URL://".Length)
                                ItemLista_Fake_Click_THREADSAFE(ITEM_NAME, ITEM_URL, New MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If
        End If
    End Sub
#End Region

#Region "Funciones de DEscargador_HTML"

    ''' <summary>
    ''' Starts an asynchronous string download through the given proxy and returns at once. The page
    ''' itself is sent as the Referer. Headers are cleared first, so values from an earlier request
    ''' are not carried over. No value is returned.
    ''' </summary>
    Public Function GetPageHTMLPROXY(ByVal URL As String, ByVal DireccionProxy As String)
        On Error Resume Next
        Descargador_HTML.Headers.Clear()
        Descargador_HTML.Headers(HttpRequestHeader.Referer) = URL
        Descargador_HTML.Headers(HttpRequestHeader.UserAgent) = UserAgent_1
        Dim PROXY_ADDRESS As New WebProxy(DireccionProxy)
        Descargador_HTML.Proxy = PROXY_ADDRESS
        Descargador_HTML.Encoding = System.Text.Encoding.UTF8
        Descargador_HTML.DownloadStringAsync(New Uri(URL))
    End Function

    Private Sub Descargador_HTML_DownloadFileCompleted(sender As Object, e As AsyncCompletedEventArgs) Handles Descargador_HTML.DownloadFileCompleted
        On Error Resume Next
        If Descargador_HTML_CONTENIDO_A_TRATAR.StartsWith("PELLAREL_DOWNLOAD_LIST://") Then
            Dim Nombre_Lista As String = Descargador_HTML_CONTENIDO_A_TRATAR.Remove(0, Descargador_HTML_CONTENIDO_A_TRATAR.IndexOf("://") + 3)
            Dim Nombre_Lista_GoBack As String = Nombre_Lista.Remove(0, Nombre_Lista.LastIndexOf("/") + 1)
            Nombre_Lista_GoBack = Nombre_Lista_GoBack.Remove(Nombre_Lista_GoBack.LastIndexOf("."))
            Nombre_Lista_GoBack = Nombre_Lista_GoBack.Remove(Nombre_Lista_GoBack.LastIndexOf(".m3u"))
            Dim Contenido_Lista As String = File.ReadAllText(Obtener_PELLAREL_TMP_LIST_ACTUAL, System.Text.Encoding.UTF8)
            If String.IsNullOrEmpty(Contenido_Lista) Then
                Contenido_Lista = ""
            End If
            ' A file without an #EXTM3U header is not treated as a playlist. The list is replaced
            ' by an error item and a retry item that points at the current history URL.
            If Contenido_Lista.ToUpper.Contains("#EXTM3U") = False Then
                VisorListasPublico.Controls.Clear()
                AgregarItem_ListaActual("Error al obtener la lista remota", "PELLAREL_NULL", CrearImageText(WebUtility.HtmlDecode("&#xE002;"), COLOR_ICONOS_GENERICOS, 100), Nothing, Nothing, Nothing, Nothing, Nothing)
                AgregarItem_ListaActual("¿Reintentar?", Obtener_URL_Historial(True), CrearImageText(WebUtility.HtmlDecode("&#xE5D5;"), COLOR_ICONOS_GENERICOS, 100), Nothing, Nothing, Nothing, Nothing, Nothing)
                toolstrip3.Visible = False
            Else
                Directory.CreateDirectory("Listas")
                toolstrip3.Visible = False
                VisorListasPublico.Controls.Clear()
                ' A list opened from an item named "Ir al comienzo" does not overwrite the
                ' remembered last list name.
                If ultimo_item_lista_clickeado.text = "Ir al comienzo" = False Then
                    ultima_lista_clickeada_nombre = Nombre_Lista_GoBack
                End If
                ' The worker receives the list URL part, not the short name.
                BW_CargarCodigo_Lista.RunWorkerAsync(Nombre_Lista)
            End If
        End If
    End Sub

#End Region

#Region "Requisador Livestreamer"

    ''' <summary>
    ''' Polls the external streaming process on each tick. While the process runs, the loading label
    ''' and busy flag are set again. When it exits, polling stops and an error is shown.
    ''' </summary>
    Private Sub Requisador_Livestreamer_Tick(sender As Object, e As EventArgs) Handles Requisador_Livestreamer.Tick
        On Error Resume Next
        If Livestreamer.HasExited = True Then
            toolstrip3.Visible = False
            Requisador_Livestreamer.Stop()
            MsgBox_Custom.AbrirMsgBox("Error", "Error de reproduccion." & vbCrLf & "Es posible que el enlace tenga un problema.", Me)
            reproductor_esta_cargando = False
            Exit Sub
        End If
        toolstrip3.Visible = True
        toolstriplabel5.Text = "Cargando Streamlink"
        reproductor_esta_cargando = True
    End Sub
#End Region

#Region "Settings"
    ''' <summary>
    ''' Stores Nombre=Valor in a plain-text settings file, creating the folder and the file when
    ''' they are missing. Every line that starts with "Nombre=" is dropped and the new pair is
    ''' appended at the end. For example, a file holding A=1 and B=2 becomes A=1 and B=3 after
    ''' writing B=3. No value is returned.
    ''' </summary>
    Public Function Escribir_Settings(ByVal Ruta As String, ByVal Nombre As String, ByVal Valor As String)
        Dim ArchivoDestino As String = Ruta
        ' A parent folder is created only when the path holds a slash. A bare file name is
        ' written in the current directory.
        If ArchivoDestino.Contains("/") Then
            ArchivoDestino = ArchivoDestino.Remove(ArchivoDestino.LastIndexOf("/"))
            If Not Directory.Exists(ArchivoDestino) Then
                Directory.CreateDirectory(ArchivoDestino)
            End If
        End If
        If Not File.Exists(Ruta) Then
            File.WriteAllText(Ruta, "", System.Text.Encoding.UTF8)
        End If
        Dim FileStr As String = File.ReadAllText(Ruta, System.Text.Encoding.UTF8)
        ' A temporary TextBox splits the text into lines and handles both CRLF and LF line
        ' endings.
        Dim ContentFile As New TextBox
        ContentFile.Text = FileStr
        Dim modified_file_text As String
        For index = 0 To ContentFile.Lines.Count - 1
            If Not ContentFile.Lines(index).StartsWith(Nombre & "=") Then
                modified_file_text &= ContentFile.Lines(index) & vbCrLf
            End If
        Next
        modified_file_text &= Nombre & "=" & Valor & vbCrLf
        ' Removes the lines that hold only whitespace, so blank lines don't pile up over repeated
        ' writes.
        modified_file_text = System.Text.RegularExpressions.Regex.Replace(modified_file_text, "^\s+$[\r\n]*", "", System.Text.RegularExpressions.RegexOptions.Multiline)
        File.WriteAllText(Ruta, modified_file_text, System.Text.Encoding.UTF8)
        ContentFile.Dispose()
    End Function
#End Region

End Class
