' Drives the main window's tab strip, navigation panel and busy indicators. Each tab is a panel in
' Panel7 whose Tag holds a creation number; that number is also the Name of its list viewer in
' Panel4 and of its history ListBox in Contenedor_Historiales_Navegacion, so switching tabs means
' finding both by that Tag and pointing VisorListasPublico and Historial_Navegacion at them. Most
' actions first check that nothing is loading (reproductor_esta_cargando, Descargador_HTML,
' BW_Plugins, BW_CargarCodigo_Lista) and do nothing while any of them is busy. Timers poll shared
' state to swap the loading indicator and tab caption, show or hide Panel3's scroll bar, and stop
' console processes once their launcher exits.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Drawing.Text
Imports System.IO.Compression

Partial Public Class Inicio
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' When the list-loading worker finishes, the active tab's caption handler runs again so the
    ''' tab reflects the loaded content.
    ''' </summary>
    Private Sub BW_CargarCodigo_Lista_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BW_CargarCodigo_Lista.RunWorkerCompleted
        ULTIMA_PESTAÑA_CLICKEADA_TextChanged(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Refreshes the active tab's caption after the plugin worker finishes, in the same way as the
    ''' list-loading worker.
    ''' </summary>
    Private Sub BW_Plugins_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BW_Plugins.RunWorkerCompleted
        ULTIMA_PESTAÑA_CLICKEADA_TextChanged(Nothing, Nothing)
    End Sub

    Private Sub LIST_ACTION_BUTTON_Click(sender As Object, e As EventArgs) Handles LIST_ACTION_BUTTON.Click
        On Error Resume Next
        ' Only runs while nothing is loading; otherwise a replay would overlap a load that is
        ' still running.
        If reproductor_esta_cargando = False And Descargador_HTML.IsBusy = False And BW_CargarCodigo_Lista.IsBusy = False Then

            Dim Ultima_Pestaña As String = ULTIMA_PESTAÑA_CLICKEADA.Text
            Dim Url_PostConsulta = Obtener_URL_Historial()
            ' Replays the current history URL with a right-button MouseEventArgs, so
            ' ItemLista_Fake_Click_THREADSAFE takes its right-click path instead of a normal open.
            ItemLista_Fake_Click_THREADSAFE(Ultima_Pestaña, Url_PostConsulta, New MouseEventArgs(MouseButtons.Right, 0, 0, 0, 0))

        End If
    End Sub

    Private Sub VisorListasPublico_SizeChanged(sender As Object, e As EventArgs) Handles VisorListasPublico.SizeChanged
        ' Leaves the middle fifth of the viewer for the loading image: each side is padded by
        ' size/2.5, so a 1000 px wide viewer gets 400 px left and right and a 200 px gap.
        PerritoCargando_Panel.Padding = New Padding(VisorListasPublico.Width / 2.5, VisorListasPublico.Height / 2.5, VisorListasPublico.Width / 2.5, VisorListasPublico.Height / 2.5)
        If Not VisorListasPublico.BackgroundImage Is Nothing Then
            VisorListasPublico.Refresh()
        End If
    End Sub

    Private Sub toolstrip3_VisibleChanged(sender As Object, e As EventArgs) Handles toolstrip3.VisibleChanged
        On Error Resume Next
        If toolstrip3.Visible = False Then
            toolstriplabel5.Text = ""
            ' This is the first time the status strip hides after the startup update check, and
            ' only if the updater has left its FULL_INSTALLED marker file.
            If INITIAL_UPDATES_CHECK_LAUNCHED = True Then
                If File.Exists("Archivos/Updater/FULL_INSTALLED") Then
                    ' The flag is cleared first so that later hides of the strip do not wire the
                    ' handlers a second time.
                    INITIAL_UPDATES_CHECK_LAUNCHED = False
                    Cancelar_Tarea_THREADSAFE()
                    BW_Plugins.CancelImmediately()
                    Dim USERCONFIG_ULTIMA_CATEGORIA_VISITADA = Leer_Settings("Archivos/Opciones.PELLAREL", "ULTIMA_CATEGORIA_VISITADA")
                    For Each ControlEnumerado As Control In Panel3.Controls
                        ' Controls named ANCLAJE_ are skipped; every other Panel3 child becomes a
                        ' category that opens on mouse up.
                        If Not ControlEnumerado.Name.StartsWith("ANCLAJE_") Then AddHandler ControlEnumerado.MouseUp, AddressOf Categoria_Clickeada
                        ' Reopens the category whose text matches the one saved in the options
                        ' file, as if it had been left-clicked.
                        If ControlEnumerado.Text = USERCONFIG_ULTIMA_CATEGORIA_VISITADA Then
                            Categoria_Clickeada(ControlEnumerado, New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
                        End If
                    Next
                End If
            End If
        End If
    End Sub

    Private Sub Requisador_VisorEstadoPlugins_Tick(sender As Object, e As EventArgs) Handles Requisador_VisorEstadoPlugins.Tick
        On Error Resume Next
        Dim Estado_Plugins$ = DEVOLUCION_PLUGINS_PARSER_STATUS
        ' An empty status means the plugin parser has not reported yet, so a default caption is
        ' shown.
        If String.IsNullOrEmpty(Estado_Plugins) Then
            toolstriplabel5.Text = "Cargando Plugin"
        Else
            toolstriplabel5.Text = Estado_Plugins
        End If
    End Sub

    Private Sub Requisador_Procesos_Reproduccion_Tick(sender As Object, e As EventArgs) Handles Requisador_Procesos_Reproduccion.Tick
        On Error Resume Next
        ' Each entry has the form "launcherPid:consolePid[,consolePid...]", for example
        ' "1234:5678,9012".
        If Lista_Procesos_Reproduccion.Count > 0 Then
            For Each CadenaProcesos As String In Lista_Procesos_Reproduccion
                ' Takes the text before the first colon as the launcher's process id, so
                ' "1234:5678,9012" gives "1234".
                Dim Id_proceso_madre_lanzador = CadenaProcesos.Remove(CadenaProcesos.IndexOf(":"))
                ' Starts as True so that, under On Error Resume Next, a launcher id that no longer
                ' resolves to a process (GetProcessById throws) is treated as having exited.
                Dim EstadoCMD_PADRE = True
                Dim Proceso_Madre As Process = Process.GetProcessById(Id_proceso_madre_lanzador)
                EstadoCMD_PADRE = Proceso_Madre.HasExited
                Proceso_Madre.Dispose()
                If EstadoCMD_PADRE = True Then
                    ' Takes everything after the colon, so the example entry gives "5678,9012".
                    Dim Id_procesos_consola = CadenaProcesos.Remove(0, CadenaProcesos.IndexOf(":") + 1)
                    ' Several console ids are separated by commas; a single id is stopped
                    ' directly.
                    If Id_procesos_consola.Contains(",") = True Then
                        Dim Arreglo_Procesos_CMD = Id_procesos_consola.Split(New String() {","}, StringSplitOptions.None)
                        For Each ProcesoConsola In Arreglo_Procesos_CMD
                            CERRAR_PROCESO_SAFE_CTRL_C_BYPID(ProcesoConsola)
                        Next
                    Else
                        CERRAR_PROCESO_SAFE_CTRL_C_BYPID(Id_procesos_consola)
                    End If
                    ' Once its console processes have been stopped, the entry is dropped so it is
                    ' not handled again.
                    Lista_Procesos_Reproduccion.Remove(CadenaProcesos)
                End If
            Next
        End If
    End Sub

    Private Sub Ocultador_ScrollNavegacion_Tick(sender As Object, e As EventArgs) Handles Ocultador_ScrollNavegacion.Tick
        On Error Resume Next

        ' Milliseconds Panel3's scroll bar stays visible after the pointer leaves or a drag ends.
        Dim TiempoLimiteMenu% = 3000

        ' -1 marks the first tick; starting at the limit means the bar may hide at once if the
        ' pointer is not over Panel3.
        If UltimoEstado_BarraNavegacion_Timeout = -1 Then UltimoEstado_BarraNavegacion_Timeout = TiempoLimiteMenu
        ' Counts elapsed time since the last reset; with a 100 ms interval the bar hides about 30
        ' ticks after the pointer leaves.
        UltimoEstado_BarraNavegacion_Timeout += Ocultador_ScrollNavegacion.Interval
        Dim EstaClickado As Boolean = False
        Dim EstaEnPanel3 As Boolean = False

        If MouseButtons = Windows.Forms.MouseButtons.Left Then EstaClickado = True
        If Panel3.Bounds.Contains(PointToClient(MousePosition)) = True Then EstaEnPanel3 = True

        ' The state is "adentro" (pointer over Panel3), "scroll" (a drag started inside) or
        ' "afuera". Holding the left button keeps the timer at zero; releasing it drops the state
        ' to "afuera", and the checks below move it back to "adentro" if the pointer is still over
        ' the panel.
        If UltimoEstado_Mouse_BarraNavegacion = "scroll" Or UltimoEstado_Mouse_BarraNavegacion = "adentro" Then
            If EstaClickado = True Then
                UltimoEstado_BarraNavegacion_Timeout = 0
            Else
                UltimoEstado_Mouse_BarraNavegacion = "afuera"
            End If
        End If

        ' A press that starts inside the panel becomes a drag, so the bar stays while the pointer
        ' is dragged outside Panel3.
        If UltimoEstado_Mouse_BarraNavegacion = "adentro" And EstaClickado = True Then
            UltimoEstado_Mouse_BarraNavegacion = "scroll"
        ElseIf UltimoEstado_Mouse_BarraNavegacion <> "scroll" Then
            If EstaEnPanel3 = True Then
                UltimoEstado_BarraNavegacion_Timeout = 0
                UltimoEstado_Mouse_BarraNavegacion = "adentro"
            Else
                UltimoEstado_Mouse_BarraNavegacion = "afuera"
            End If
        End If

        ' A drag that comes back over the panel returns to "adentro"; a drag that has timed out
        ' counts as outside.
        If UltimoEstado_Mouse_BarraNavegacion = "scroll" Then
            If EstaEnPanel3 = True Then UltimoEstado_Mouse_BarraNavegacion = "adentro"
            If UltimoEstado_BarraNavegacion_Timeout >= TiempoLimiteMenu Then UltimoEstado_Mouse_BarraNavegacion = "afuera"
        End If


        If UltimoEstado_Mouse_BarraNavegacion = "adentro" Or UltimoEstado_Mouse_BarraNavegacion = "scroll" Then
            ' BarraNavegacion_Abierta tracks what ShowScrollBar last did, so the native call runs
            ' only on a change and not on every tick.
            If Panel3.VerticalScroll.Visible = True And BarraNavegacion_Abierta = False Then
                ShowScrollBar(Panel3.Handle, ScrollBarDirection.SB_VERT, True)
                BarraNavegacion_Abierta = True
            End If
        End If

        ' Hides the bar only after the timeout has run out with the pointer outside and no drag in
        ' progress.
        If UltimoEstado_Mouse_BarraNavegacion = "afuera" Then
            If UltimoEstado_BarraNavegacion_Timeout >= TiempoLimiteMenu Then
                If Panel3.VerticalScroll.Visible = True And BarraNavegacion_Abierta = True Then
                    ShowScrollBar(Panel3.Handle, ScrollBarDirection.SB_VERT, False)
                    BarraNavegacion_Abierta = False
                End If
            End If
        End If
    End Sub

    Private Sub Inicio_MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseWheel
        ' Gives focus to whichever panel is under the pointer, so the wheel scrolls that panel
        ' rather than the one that had focus.
        If Panel3.Bounds.Contains(PointToClient(MousePosition)) = True Then
            Panel3.Select()
        Else
            VisorListasPublico.Select()
        End If
    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        ' With an empty search box the button acts like Button1 (third argument False); otherwise
        ' it searches the navigation bar.
        If String.IsNullOrEmpty(TextBox1.Text) = True Then
            Button1_Click(Nothing, Nothing, False)
        Else
            BUSCAR_EN_BARRA_NAVEGACION()
        End If
    End Sub

    Private Sub FullSearchBTN_Click(sender As Object, e As EventArgs) Handles FullSearchBTN.Click
        ' Full search runs only while idle, since it replaces the current tab's list.
        If reproductor_esta_cargando = False And Descargador_HTML.IsBusy = False _
            And BW_Plugins.IsBusy = False And BW_CargarCodigo_Lista.IsBusy = False Then
            Dim URL_Busqueda_SinArgs = ObtenerURLSinArgumentos(Obtener_URL_Historial(True))
            ' The Button4 category is mapped to the favourites playlist file, so that category can
            ' be searched as a list.
            If URL_Busqueda_SinArgs = "PELLAREL_CATEGORY_BROWSE://Button4" Then _
                URL_Busqueda_SinArgs = "PELLAREL_LIST_BROWSE://Archivos/Favoritos.m3u"
            ' Appends the query between markers, e.g. "rock" gives
            ' "...[PELLAREL_LIST_SELECTED_FULLSEARCH]rock[/PELLAREL_LIST_SELECTED_FULLSEARCH]".
            If String.IsNullOrEmpty(TextBox1.Text) = False Then _
                URL_Busqueda_SinArgs &= "[PELLAREL_LIST_SELECTED_FULLSEARCH]" & TextBox1.Text & "[/PELLAREL_LIST_SELECTED_FULLSEARCH]"

            ' Only list and plugin URLs can be searched in full; for any other URL the click does
            ' nothing.
            If URL_Busqueda_SinArgs.StartsWith("PELLAREL_LIST_BROWSE://") Or URL_Busqueda_SinArgs.StartsWith("PELLAREL_PLUGIN_") Then

                VisorListasPublico.Focus()
                ' Processes pending messages so the focus change is handled before the buttons are
                ' hidden.
                Application.DoEvents()
                Button5.Hide()
                FullSearchBTN.Hide()

                ItemLista_Fake_Click_THREADSAFE(Obtener_Nombre_Historial(), URL_Busqueda_SinArgs, New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
                If modo_inmersivo_activado = True Then Label2_Click(Nothing, Nothing)

            End If
        End If
    End Sub

    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
        ' Each edit scrolls the navigation panel back to the top and shows again the buttons that
        ' FullSearchBTN_Click hid.
        Panel3.VerticalScroll.Value = 0
        Button5.Show()
        FullSearchBTN.Show()
    End Sub

    Private Sub TextBox1_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBox1.KeyDown
        ' Enter alone clicks Button1, Shift+Enter searches the navigation bar, and Alt+Enter runs
        ' the full search; with both Shift and Alt held, both searches run.
        If e.KeyCode = Keys.Enter Then
            Dim Con_Modificador As Boolean = False
            If e.Shift = True Then
                Con_Modificador = True
                BUSCAR_EN_BARRA_NAVEGACION()
                e.Handled = True
            End If
            If e.Alt = True Then
                Con_Modificador = True
                FullSearchBTN_Click(Nothing, Nothing)
                e.Handled = True
            End If
            If Con_Modificador = False Then
                Button1.Focus()
                Button1.PerformClick()
                e.Handled = True
            End If
        End If
        ' Blocks every Ctrl shortcut in the search box except copy, paste, select all, cut and
        ' undo.
        If e.Control = True Then
            If e.KeyCode <> Keys.C And e.KeyCode <> Keys.V And e.KeyCode <> Keys.A And e.KeyCode <> Keys.X And e.KeyCode <> Keys.Z Then
                e.SuppressKeyPress = True
            End If
        End If
    End Sub

    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles TextBox1.KeyPress
        ' Handling Enter in KeyDown does not stop the KeyPress that follows, so the Return
        ' character is also discarded here.
        If e.KeyChar = Convert.ToChar(Keys.Return) Then e.Handled = True
    End Sub

    Private Sub Requisador_Perrito_Tick(sender As Object, e As EventArgs) Handles Requisador_Perrito.Tick
        On Error Resume Next

        'Ocultar perrito
        If reproductor_esta_cargando = False And Descargador_HTML.IsBusy = False _
                            And BW_Plugins.IsBusy = False And BW_CargarCodigo_Lista.IsBusy = False Then
            PerritoCargando.Enabled = False
            ' An empty viewer keeps the loading panel in front instead of showing a blank list.
            If VisorListasPublico.Controls.Count > 0 Then
                Panel4.BringToFront()
            Else
                PerritoCargando_Panel.BringToFront()
            End If
            ' The tab caption is restored from the history once per idle period, so a caption set
            ' later during that period is not overwritten on every tick.
            If TEXTO_YA_ESTABLECIDO = False Then
                TEXTO_YA_ESTABLECIDO = True
                ' Setting the caption raises ULTIMA_PESTAÑA_CLICKEADA_TextChanged, which
                ' AgregarPestaña wired to each tab button.
                ULTIMA_PESTAÑA_CLICKEADA.Text = Obtener_Nombre_Historial()
                LIST_ACTION_BUTTON.Show()
            End If
        Else
            PerritoCargando.Enabled = AnimarIndicadorCarga
            PerritoCargando.BringToFront()
            PerritoCargando_Panel.BringToFront()

            ' Clears the flag so the real caption is restored once the current task ends.
            TEXTO_YA_ESTABLECIDO = False
            ULTIMA_PESTAÑA_CLICKEADA.Text = "Tarea en ejecucion"
            LIST_ACTION_BUTTON.Hide()
        End If
    End Sub

    Sub FixedFocusVisorListasPublico(sender As Object, e As EventArgs)
        ' Returns focus to the list viewer unless the search box or the viewer already has it;
        ' ToolStrip1 takes focus when the viewer cannot.
        If TextBox1.Focused = False And VisorListasPublico.Focused = False Then
            If VisorListasPublico.CanFocus = True Then
                VisorListasPublico.Focus()
            Else
                ToolStrip1.Focus()
            End If
        End If
    End Sub

    Private Sub Inicio_Layout(sender As Object, e As LayoutEventArgs) Handles Me.Layout
        ' Marks the scroll bar as open after each layout pass, so the hide branch of
        ' Ocultador_ScrollNavegacion_Tick can run again.
        BarraNavegacion_Abierta = True
    End Sub

    Private Sub DOWNLOADS_BUTTON_Click(sender As Object, e As EventArgs) Handles DOWNLOADS_BUTTON.Click
        Descargas.Show()
        Descargas.Focus()
    End Sub

    ''' <summary>
    ''' Returns "OK" after adding a tab, or "FAIL" when 15 tabs are already open. The new tab
    ''' becomes the active one, with its own viewer and history list.
    ''' </summary>
    Function AgregarPestaña(Nombre As String) As String
        On Error Resume Next
        If Panel7.Controls.Count >= 15 Then
            MsgBox_Custom.AbrirMsgBox("Error", "Limite de pestañas superado.", Me)
            Return "FAIL"
        End If

        Dim NuevaPestaña As New Panel
        ' Removes the highlight from the tab that was active; the new tab takes the highlight
        ' colour of Panel4.
        ULTIMA_PESTAÑA_CLICKEADA.parent.BackColor = Nothing
        NuevaPestaña.BackColor = Panel4.BackColor
        NuevaPestaña.Name = "PELLAREL_TAB"
        NuevaPestaña.Font = New Drawing.Font("Segoe UI", 12, FontStyle.Regular)
        NuevaPestaña.AutoSize = True
        ' Equal minimum and maximum widths fix every tab at 150 px, while AutoSize sets the
        ' height.
        NuevaPestaña.MinimumSize = New Point(150, 0)
        NuevaPestaña.MaximumSize = New Point(150, 0)
        NuevaPestaña.Dock = DockStyle.Left
        Dim Nuevo_Boton_Pestaña As New Button
        Nuevo_Boton_Pestaña.FlatStyle = FlatStyle.Flat
        Nuevo_Boton_Pestaña.AutoSize = True
        Nuevo_Boton_Pestaña.AutoSizeMode = AutoSizeMode.GrowAndShrink
        Nuevo_Boton_Pestaña.FlatAppearance.BorderSize = 0
        Nuevo_Boton_Pestaña.Dock = DockStyle.Fill
        Nuevo_Boton_Pestaña.TextAlign = ContentAlignment.MiddleLeft
        Nuevo_Boton_Pestaña.UseCompatibleTextRendering = True
        Nuevo_Boton_Pestaña.AutoEllipsis = True
        Nuevo_Boton_Pestaña.Text = Nombre
        NuevaPestaña.Controls.Add(Nuevo_Boton_Pestaña)

        AddHandler Nuevo_Boton_Pestaña.MouseUp, AddressOf PestañaClickeada
        ' Changes to a tab's text run the same caption handler that the loading timer and workers
        ' call.
        AddHandler Nuevo_Boton_Pestaña.TextChanged, AddressOf ULTIMA_PESTAÑA_CLICKEADA_TextChanged

        Dim Nuevo_Boton_Cerrar_Pestaña As New Button
        Nuevo_Boton_Cerrar_Pestaña.BackColor = toolstrip3.BackColor
        Nuevo_Boton_Cerrar_Pestaña.ForeColor = ObtenerColorOpuesto(Nuevo_Boton_Cerrar_Pestaña.BackColor)
        ' The close button starts hidden; only its Parent is used by CerrarPestaña.
        Nuevo_Boton_Cerrar_Pestaña.Visible = False
        Nuevo_Boton_Cerrar_Pestaña.FlatStyle = FlatStyle.Flat
        Nuevo_Boton_Cerrar_Pestaña.FlatAppearance.BorderSize = 0
        Nuevo_Boton_Cerrar_Pestaña.AutoSize = True
        Nuevo_Boton_Cerrar_Pestaña.AutoSizeMode = AutoSizeMode.GrowAndShrink
        Nuevo_Boton_Cerrar_Pestaña.Dock = DockStyle.Right
        Nuevo_Boton_Cerrar_Pestaña.Text = "X"
        NuevaPestaña.Controls.Add(Nuevo_Boton_Cerrar_Pestaña)

        AddHandler Nuevo_Boton_Cerrar_Pestaña.MouseUp, AddressOf CerrarPestaña

        Dim Nuevo_Divisor_Pestaña_Izquierda As New Panel
        Nuevo_Divisor_Pestaña_Izquierda.Name = "divisor_tab"
        Nuevo_Divisor_Pestaña_Izquierda.Dock = DockStyle.Left
        Nuevo_Divisor_Pestaña_Izquierda.BackColor = Panel4.BackColor
        Nuevo_Divisor_Pestaña_Izquierda.Size = New Point(1, Nuevo_Boton_Cerrar_Pestaña.Size.Height)
        NuevaPestaña.Controls.Add(Nuevo_Divisor_Pestaña_Izquierda)

        Dim Nuevo_Divisor_Pestaña_Derecha As New Panel
        Nuevo_Divisor_Pestaña_Derecha.Name = "divisor_tab"
        Nuevo_Divisor_Pestaña_Derecha.Dock = DockStyle.Right
        Nuevo_Divisor_Pestaña_Derecha.BackColor = Panel4.BackColor
        Nuevo_Divisor_Pestaña_Derecha.Size = New Point(1, Nuevo_Boton_Cerrar_Pestaña.Size.Height)
        NuevaPestaña.Controls.Add(Nuevo_Divisor_Pestaña_Derecha)

        ' No part of the tab takes keyboard focus, so Tab moves past the strip.
        For I = 0 To NuevaPestaña.Controls.Count - 1
            NuevaPestaña.Controls(I).TabStop = False
            NuevaPestaña.Controls(I).TabIndex = 0
        Next

        Panel7.Controls.Add(NuevaPestaña)
        ' With left docking, the control at the front of the z-order is laid out last, so the new
        ' tab appears at the right end of the strip.
        NuevaPestaña.BringToFront()
        ULTIMA_PESTAÑA_CLICKEADA = Nuevo_Boton_Pestaña

        Dim NuevoVisor As New PELLAREL_FlowPanel
        NuevoVisor.Tag = New ListBox
        NuevoVisor.Visible = False
        NuevoVisor.Dock = DockStyle.Fill
        NuevoVisor.AutoScroll = True
        NuevoVisor.BackgroundImage = VisorListasPublico.BackgroundImage
        NuevoVisor.BackgroundImageLayout = VisorListasPublico.BackgroundImageLayout
        NuevoVisor.BackColor = VisorListasPublico.BackColor
        ' The counter is only ever incremented, so ids stay unique after tabs close. The same
        ' number links the tab (Tag), its viewer (Name) and its history ListBox (Name) for the
        ' Controls.Find lookups.
        NUMERO_INALTERABLE_PESTAÑAS_CREADAS += 1
        NuevoVisor.Name = NUMERO_INALTERABLE_PESTAÑAS_CREADAS
        NuevaPestaña.Tag = NUMERO_INALTERABLE_PESTAÑAS_CREADAS
        Panel4.Controls.Add(NuevoVisor)
        ' From here on VisorListasPublico refers to the new tab's viewer.
        VisorListasPublico = NuevoVisor
        Definir_Estilo_Items()
        VisorListasPublico.Show()
        VisorListasPublico.BringToFront()

        Dim NuevoList As New ListBox
        NuevoList.Name = NUMERO_INALTERABLE_PESTAÑAS_CREADAS
        Contenedor_Historiales_Navegacion.Controls.Add(NuevoList)
        Historial_Navegacion = NuevoList
        TAB_HISTORY_BUTTON.Hide()

        Return "OK"

    End Function

    Private Sub Button10_Click(sender As Object, e As EventArgs) Handles Button10.Click
        On Error Resume Next
        VisorListasPublico.Focus()
        ' Uses the width of a tab as the step size; every tab has the same fixed 150 px width.
        Dim ancho_pestaña% = Panel7.Controls(1).ClientSize.Width
        ' The condition holds when Panel7.Left is below zero. From -350 the strip moves to -200;
        ' from -100 it would reach 50, so it is clamped to 0.
        If ancho_pestaña > Panel7.Left + Panel7.Controls(1).ClientSize.Width Then
            Panel7.Left += Panel7.Controls(1).ClientSize.Width
            If Panel7.Left > 0 Then Panel7.Left = 0
        Else
            Panel7.Left = 0
        End If

    End Sub

    Private Sub Button11_Click(sender As Object, e As EventArgs) Handles Button11.Click
        On Error Resume Next

        VisorListasPublico.Focus()
        ' Room for tabs between the two arrow buttons; both values are used as integers below.
        Dim espacio_entre_boton10_boton11$ = Button11.Location.X - Button10.Location.X - Button11.ClientSize.Width
        Dim posicion_del_ultimo_elemento_en_panel7$ = Panel7.ClientSize.Width + Panel7.Left
        ' Scrolls only when the strip's right edge lies past that room.
        If CInt(posicion_del_ultimo_elemento_en_panel7) > CInt(espacio_entre_boton10_boton11) Then
            Panel7.Dock = DockStyle.None
            Panel7.MinimumSize = New Point(0, Panel6.Height)
            ' How far the strip runs past the room. With 600 px of room and a right edge at 700,
            ' the 100 px overflow is smaller than a tab, so the strip moves 100 px; a 400 px
            ' overflow moves it one tab (150 px).
            Dim espacio_real_restante_menos_execeso_del_ultimo_elemento% = posicion_del_ultimo_elemento_en_panel7 - espacio_entre_boton10_boton11
            Dim ancho_pestaña% = Panel7.Controls(1).ClientSize.Width
            If espacio_real_restante_menos_execeso_del_ultimo_elemento < ancho_pestaña Then
                Panel7.Left -= espacio_real_restante_menos_execeso_del_ultimo_elemento
            Else
                Panel7.Left -= Panel7.Controls(1).ClientSize.Width
            End If

        End If

    End Sub

    ''' <summary>
    ''' Left-click makes the sender's tab active; right-click offers to close the tabs on one side
    ''' or all the others. The sender is a child of a tab panel, so sender.parent is the tab.
    ''' </summary>
    Sub PestañaClickeada(sender As Object, e As MouseEventArgs)
        VisorListasPublico.Focus()
        If reproductor_esta_cargando = False And Descargador_HTML.IsBusy = False _
            And BW_Plugins.IsBusy = False And BW_CargarCodigo_Lista.IsBusy = False Then
            If e.Button = Windows.Forms.MouseButtons.Left Then
                ScrollHacia_Pestaña(Panel7.Controls.IndexOf(sender.parent))
                ' Stops the logo timer and cancels the logo downloaders before the viewer changes,
                ' so logos are not loaded into a viewer that is no longer shown; the timer is
                ' re-enabled at the end.
                Invoke(New dlgTimerEnable(AddressOf TimerEnable), Requisador_DescargaLogos, False)
                Descargador_Logos.CancelAsync()
                Descargador_Logos.Dispose()
                BW_DescargaLogos.CancelImmediately()
                BW_DescargaLogos.Dispose()
                ULTIMA_PESTAÑA_CLICKEADA.parent.backcolor = Nothing
                sender.parent.backcolor = Panel4.BackColor
                ULTIMA_PESTAÑA_CLICKEADA = sender
                ' Looks up the history list and viewer whose Name equals the tab's Tag, which
                ' AgregarPestaña set to the same number.
                Historial_Navegacion = Contenedor_Historiales_Navegacion.Controls.Find(sender.parent.tag, True)(0)
                VisorListasPublico = Panel4.Controls.Find(sender.parent.tag, True)(0)
                Definir_Estilo_Items()
                VisorListasPublico.Show()
                VisorListasPublico.BringToFront()
                ULTIMA_PESTAÑA_CLICKEADA_TextChanged(Nothing, Nothing)
                Invoke(New dlgTimerEnable(AddressOf TimerEnable), Requisador_DescargaLogos, True)
            End If
            If e.Button = Windows.Forms.MouseButtons.Right Then
                Dim OpcionesDisponibles$ = "Cerrar pestañas a la derecha" & vbNewLine &
                    "Cerrar pestañas a la izquierda" & vbNewLine &
                    "Cerrar otras pestañas"
                Dim Resultado_Accion$ = MenuAccionesSimples.AbrirInputBox("Acciones de pestañas", OpcionesDisponibles, "", Me)
                If Not String.IsNullOrEmpty(Resultado_Accion) Then
                    ' Tabs at higher indices in Panel7 are laid out further left, so "left" means
                    ' a higher index than the clicked tab.
                    If Resultado_Accion = "Cerrar pestañas a la izquierda" Then
                        Dim LoopBreak As Boolean = False, ItemBorrado As Boolean = False
                        While LoopBreak = False
                            ' Closing a tab changes Panel7.Controls, so each pass closes at most
                            ' one tab and starts the loop again, finding the clicked tab's index
                            ' anew. The loop ends on a pass that closes nothing.
                            For Each ControlEnumerado As Control In Panel7.Controls
                                Dim indice_del_sender_actual% = Panel7.Controls.IndexOf(sender.parent)
                                If Panel7.Controls.IndexOf(ControlEnumerado) > indice_del_sender_actual Then
                                    ' Any child of the tab works here, since CerrarPestaña only
                                    ' uses the sender's Parent.
                                    CerrarPestaña(ControlEnumerado.Controls(2), New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
                                    ItemBorrado = True
                                    Exit For
                                Else
                                    ItemBorrado = False
                                End If
                            Next
                            If ItemBorrado = False Then LoopBreak = True
                        End While
                    End If
                    If Resultado_Accion = "Cerrar pestañas a la derecha" Then
                        Dim LoopBreak As Boolean = False, ItemBorrado As Boolean = False
                        While LoopBreak = False
                            For Each ControlEnumerado As Control In Panel7.Controls
                                Dim indice_del_sender_actual% = Panel7.Controls.IndexOf(sender.parent)
                                ' "Right" is the mirror case: tabs with a lower index than the
                                ' clicked one.
                                If Panel7.Controls.IndexOf(ControlEnumerado) < indice_del_sender_actual Then
                                    CerrarPestaña(ControlEnumerado.Controls(2), New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
                                    ItemBorrado = True
                                    Exit For
                                Else
                                    ItemBorrado = False
                                End If
                            Next
                            If ItemBorrado = False Then LoopBreak = True
                        End While
                    End If
                    If Resultado_Accion = "Cerrar otras pestañas" Then
                        Dim LoopBreak As Boolean = False
                        While LoopBreak = False
                            For Each ControlEnumerado As Control In Panel7.Controls
                                ' Ends once only one tab is left; each pass closes the first tab
                                ' that is not the clicked one.
                                If Panel7.Controls.Count = 1 Then LoopBreak = True
                                If Not ControlEnumerado Is sender.parent Then
                                    CerrarPestaña(ControlEnumerado.Controls(2), New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
                                    Exit For
                                End If
                            Next
                        End While
                    End If
                End If
            End If
        End If
    End Sub

    Sub CerrarPestaña(sender As Object, e As MouseEventArgs)
        VisorListasPublico.Focus()
        ' Closing the only remaining tab closes the whole window, even while a load is running.
        If Panel7.Controls.Count = 1 Then
            Me.Close()
            Exit Sub
        End If
        If reproductor_esta_cargando = False And Descargador_HTML.IsBusy = False _
            And BW_Plugins.IsBusy = False And BW_CargarCodigo_Lista.IsBusy = False Then
            If Panel7.Controls.Count > 1 Then
                Panel7.Controls.Remove(sender.parent)
                ' If the active tab was closed, the frontmost remaining tab (the one furthest
                ' right) is activated first. That way VisorListasPublico and Historial_Navegacion
                ' are reassigned before their old controls are removed.
                If ULTIMA_PESTAÑA_CLICKEADA.parent.tag = sender.parent.tag Then
                    PestañaClickeada(Panel7.Controls(0).Controls(0), New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
                End If
                ' Removes the closed tab's history list and viewer by the id stored in its Tag.
                Contenedor_Historiales_Navegacion.Controls.Remove(Contenedor_Historiales_Navegacion.Controls.Find(sender.parent.tag, True)(0))
                Panel4.Controls.Remove(Panel4.Controls.Find(sender.parent.tag, True)(0))
            End If
        End If
    End Sub

End Class
