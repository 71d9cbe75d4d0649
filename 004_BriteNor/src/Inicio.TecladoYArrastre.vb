' Runs the main form's tab-strip scrolling, keyboard shortcuts, file drag-and-drop and the list
' viewer's background redraw. Size, location, paint and click events all call
' AcomodarNavegacionPestañas, which calls ScrollHacia_Pestaña to shift Panel7 so the last clicked
' tab stays inside the gap between the two navigation buttons. A dropped file is not opened
' directly: its path is written to a task file under Archivos, and WAITER_NUEVA_TAREA polls for
' that file, then reads it, deletes it and passes it to AdministrarTareaComandoPELLAREL once no
' loader or background worker is busy. Scrolling the list viewer strips its background until a
' one-second timer puts it back.
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal
Imports System.Drawing.Imaging
Imports System.Net.NetworkInformation
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Threading
Imports System.Text.Encoding
Imports System.Security.Cryptography
Imports System.IO.Compression
Imports System.Net.Sockets
Imports System.Web
Imports System.Media

Partial Public Class Inicio
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Panel6 hosts the scrolling tab panel Panel7; its height becomes Panel7's minimum height, and
    ''' the hover timer checks for it by name. Button10 and Button11 are the navigation buttons
    ''' whose positions bound the visible tab area.
    ''' </summary>
    Friend WithEvents Panel6 As Panel
    Friend WithEvents Button11 As Button
    Friend WithEvents Button10 As Button

    ''' <summary>
    ''' Available width is the gap between the left edges of Button10 and Button11, minus Button11's
    ''' width; occupied width is the right edge of tab P_Index inside Panel7. Example: Button10.X 0,
    ''' Button11.X 500 and width 20 give 480; a tab ending at 600 sets Left to -120, so its right
    ''' edge lands at 480, while a tab ending at 300 resets Left to 0.
    ''' </summary>
    Sub ScrollHacia_Pestaña(P_Index As Integer)
        Dim Espacio_Disponible As String = (Button11.Location.X - Button10.Location.X) - Button11.ClientSize.Width
        Dim Espacio_Ocupado As Integer = Panel7.Controls(P_Index).Location.X + Panel7.Controls(P_Index).ClientSize.Width
        ' Panel7 is undocked so that its Left can be set by hand, and MinimumSize keeps it as tall
        ' as Panel6 once docking no longer sizes it.
        Panel7.Dock = DockStyle.None
        Panel7.MinimumSize = New Point(0, Panel6.Height)
        If Espacio_Disponible < Espacio_Ocupado Then
            Panel7.Left = -(Math.Abs(Espacio_Ocupado - Espacio_Disponible))
        Else
            Panel7.Left = 0
        End If
    End Sub
    ''' <summary>
    ''' Scrolls to the container of the last clicked tab, then compares Panel7's full width with the
    ''' space between the buttons. When the tabs overflow, both buttons are enabled and MaximumSize
    ''' (0,0), meaning no limit, lets them show; otherwise they are disabled, shrunk to 1x1 and
    ''' Panel7 goes back to 0. If no tab was clicked or its container is not in Panel7, IndexOf
    ''' gives -1, the indexer in ScrollHacia_Pestaña throws, and On Error Resume Next carries on
    ''' with the button logic.
    ''' </summary>
    Sub AcomodarNavegacionPestañas()
        On Error Resume Next
        ScrollHacia_Pestaña(Panel7.Controls.IndexOf(ULTIMA_PESTAÑA_CLICKEADA.parent))
        Dim Espacio_Total As String = Panel7.ClientSize.Width
        Dim Espacio_Disponible As String = (Button11.Location.X - Button10.Location.X) - Button11.ClientSize.Width
        If Espacio_Total > Espacio_Disponible Then
            Button10.Enabled = True
            Button11.Enabled = True
            Button10.MaximumSize = New Size(0, 0)
            Button11.MaximumSize = New Size(0, 0)
            Button10.PerformLayout()
            Button11.PerformLayout()
        Else
            Panel7.Left = 0
            Button10.Enabled = False
            Button11.Enabled = False
            Button10.MaximumSize = New Size(1, 1)
            Button11.MaximumSize = New Size(1, 1)
            Button10.PerformLayout()
            Button11.PerformLayout()
        End If
    End Sub
    ''' <summary>
    ''' Panel7 resizing, Button11 moving, a history click and every ToolStrip2 repaint all recompute
    ''' the tab navigation.
    ''' </summary>
    Private Sub Panel7_SizeChanged(sender As Object, e As EventArgs) Handles Panel7.SizeChanged
        AcomodarNavegacionPestañas()
    End Sub

    Private Sub Button11_LocationChanged(sender As Object, e As EventArgs) Handles Button11.LocationChanged
        AcomodarNavegacionPestañas()
    End Sub

    Private Sub TAB_HISTORY_BUTTON_Click(sender As Object, e As EventArgs) Handles TAB_HISTORY_BUTTON.Click
        AcomodarNavegacionPestañas()
    End Sub

    Private Sub ToolStrip2_Paint(sender As Object, e As PaintEventArgs) Handles ToolStrip2.Paint
        AcomodarNavegacionPestañas()
    End Sub
    ''' <summary>
    ''' Hover effect polled by a timer: when the cursor is over Panel6 and over a Panel7 child named
    ''' PELLAREL_TAB, that tab's second child control is shown and the previous tab's is hidden;
    ''' anywhere else the previous one is hidden and the reference cleared. On Error Resume Next
    ''' covers the empty cases: with no tab under the cursor, Consulta.Name throws, the name stays
    ''' empty and becomes "NULL", so the hide branch runs. When the stored tab is Nothing, the Hide
    ''' call fails but the new tab is still stored and shown.
    ''' </summary>
    Private Sub Requisador_MejoradorAparienciaPestañas_Tick(sender As Object, e As EventArgs) Handles Requisador_MejoradorAparienciaPestañas.Tick
        On Error Resume Next
        Dim Resultado_Consultado As String = ToolStrip1.GetChildAtPoint(ToolStrip1.PointToClient(Control.MousePosition)).Name
        If Resultado_Consultado = "Panel6" Then
            Dim Consulta As Control = Panel7.GetChildAtPoint(Panel7.PointToClient(Control.MousePosition))
            Dim Tipo_Pestaña As String = Consulta.Name
            If String.IsNullOrEmpty(Tipo_Pestaña) Then Tipo_Pestaña = "NULL"
            If String.IsNullOrEmpty(Tipo_Pestaña) = False And Tipo_Pestaña = "PELLAREL_TAB" Then
                If Consulta IsNot ULTIMA_PESTAÑA_MEJORADOR_APARIENCIA Then
                    ULTIMA_PESTAÑA_MEJORADOR_APARIENCIA.Controls(1).Hide()
                    ULTIMA_PESTAÑA_MEJORADOR_APARIENCIA = Consulta
                    ULTIMA_PESTAÑA_MEJORADOR_APARIENCIA.Controls(1).Show()
                End If
            Else
                ULTIMA_PESTAÑA_MEJORADOR_APARIENCIA.Controls(1).Hide()
                ULTIMA_PESTAÑA_MEJORADOR_APARIENCIA = Nothing
            End If
        Else
            ULTIMA_PESTAÑA_MEJORADOR_APARIENCIA.Controls(1).Hide()
            ULTIMA_PESTAÑA_MEJORADOR_APARIENCIA = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Panel8 follows the visibility of TAB_HISTORY_BUTTON.
    ''' </summary>
    Private Sub TAB_HISTORY_BUTTON_VisibleChanged(sender As Object, e As EventArgs) Handles TAB_HISTORY_BUTTON.VisibleChanged
        If TAB_HISTORY_BUTTON.Visible = True Then
            Panel8.Show()
        Else
            Panel8.Hide()
        End If
    End Sub
    ''' <summary>
    ''' Only sets the Ctrl flag; KeyUp clears it when a key is released without Ctrl held.
    ''' </summary>
    Private Sub Inicio_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Control = True Then CTRL_ESTA_PRESIONADO = True 'No sale del IF porque mi teclado es Ñoño.
    End Sub
    ''' <summary>
    ''' Every shortcut fires on key release. COPIAR_LISTA_PROHIBIDO stops a Ctrl+C that cancelled a
    ''' task from also copying a URL further down in the same call, and On Error Resume Next lets a
    ''' failing shortcut fall through to the later checks.
    ''' </summary>
    Private Sub Inicio_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        On Error Resume Next
        Dim COPIAR_LISTA_PROHIBIDO As Boolean = False
        If e.Control = False Then CTRL_ESTA_PRESIONADO = False
        'ScrollPrincipal
        If e.KeyCode = Keys.PageUp Then
            ' PageUp moves up one LargeChange but stops at Minimum; Value 50 with LargeChange 100
            ' and Minimum 0 gives 0.
            If VisorListasPublico.VerticalScroll.Value - VisorListasPublico.VerticalScroll.LargeChange < VisorListasPublico.VerticalScroll.Minimum Then
                VisorListasPublico.VerticalScroll.Value = VisorListasPublico.VerticalScroll.Minimum
            Else
                VisorListasPublico.VerticalScroll.Value -= VisorListasPublico.VerticalScroll.LargeChange
            End If
            VisorListasPublico.PerformLayout()
        End If
        If e.KeyCode = Keys.PageDown Then
            ' PageDown mirrors PageUp and stops at Maximum.
            If VisorListasPublico.VerticalScroll.Value + VisorListasPublico.VerticalScroll.LargeChange > VisorListasPublico.VerticalScroll.Maximum Then
                VisorListasPublico.VerticalScroll.Value = VisorListasPublico.VerticalScroll.Maximum
            Else
                VisorListasPublico.VerticalScroll.Value += VisorListasPublico.VerticalScroll.LargeChange
            End If
            VisorListasPublico.PerformLayout()
        End If
        If e.KeyCode = Keys.Home Then
            VisorListasPublico.VerticalScroll.Value = VisorListasPublico.VerticalScroll.Minimum
            VisorListasPublico.PerformLayout()
        End If
        If e.KeyCode = Keys.End Then
            VisorListasPublico.VerticalScroll.Value = VisorListasPublico.VerticalScroll.Maximum
            VisorListasPublico.PerformLayout()
        End If
        'Finalizar Tareas PELLAREL
        If e.KeyCode = Keys.Escape Then
            VisorListasPublico.Select()
        End If
        ' Ctrl+C while toolstrip3 is visible cancels the running task instead of copying.
        If e.Control = True And e.KeyCode = Keys.C Then
            If toolstrip3.Visible = True Then
                COPIAR_LISTA_PROHIBIDO = True
                Cancelar_Tarea_THREADSAFE()
            End If
        End If
        If e.KeyCode = Keys.F5 Then
            ' F5 reloads the current history entry by faking a left click with the name and URL
            ' taken from the history.
            ItemLista_Fake_Click_THREADSAFE(Obtener_Nombre_Historial(), Obtener_URL_Historial(True), New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
        End If
        'BuscarEnLaBiblioteca
        If e.Control = True And e.KeyCode = Keys.F Then
            ' Opens Panel1 through Label7_Click first if it is hidden, then runs the search
            ' action.
            If Panel1.Visible = False Then Label7_Click(Nothing, Nothing)
            Label8_Click(Nothing, Nothing)
        End If
        'AbortarDescarga
        If e.Control = True And e.KeyCode = Keys.J Then
            DOWNLOADS_BUTTON_Click(Nothing, Nothing)
        End If
        'CargarListaDesdeArchivo
        If e.Control = True And e.KeyCode = Keys.L Then
            LIST_ACTION_BUTTON_Click(Nothing, Nothing)
        End If
        'CerrarPestaña
        If e.Control = True And e.KeyCode = Keys.W Then
            CerrarPestaña(ULTIMA_PESTAÑA_CLICKEADA, New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
        End If
        'CrearNuevaPestaña
        If e.Control = True And e.KeyCode = Keys.T Then
            ' Same busy check as WAITER_NUEVA_TAREA: a new tab is added only when the player and
            ' all three workers are idle.
            If reproductor_esta_cargando = False And Descargador_HTML.IsBusy = False And BW_Plugins.IsBusy = False And BW_CargarCodigo_Lista.IsBusy = False Then
                AgregarPestaña("Nueva pestaña")
            End If
        End If
        'Prioritarias
        If e.KeyCode = Keys.F1 Then Categoria_Clickeada(Me.Button2, New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
        If e.Control = True And e.KeyCode = Keys.P Then Categoria_Clickeada(Me.Button7, New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
        'ToolStripPestañaVisibilidad
        If e.Alt = True And e.KeyCode = Keys.Up Then
            If Panel1.Visible = True Then
                Label2_Click(Nothing, Nothing)
            Else
                Label7_Click(Nothing, Nothing)
            End If

        End If
        'VolverUnaPestaña
        If e.Alt = True And e.KeyCode = Keys.Left Then
            ' Going back and opening the history share one handler; only the mouse button in the
            ' fake event (left here, right for Ctrl+H) tells them apart.
            ULTIMA_PESTAÑA_HISTORIAL_CLICKEADA_MouseUp(Nothing, New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
        End If
        'AbrirElHistorial
        If e.Control = True And e.KeyCode = Keys.H Then
            ULTIMA_PESTAÑA_HISTORIAL_CLICKEADA_MouseUp(Nothing, New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Right, 0, 0, 0, 0))
        End If
        'Si la key no viene del campo de texto
        If TextBox1.Focused = False Then
            'Copiar URL de la pestaña
            If e.Control = True And e.KeyCode = Keys.C And COPIAR_LISTA_PROHIBIDO = False Then
                ' Copies the URL in the focused control's Tag, or the history URL when the Tag has
                ' none.
                Dim URL_actual As String = Leer_TAG_Item(Me.ActiveControl.Tag, "URL")
                If String.IsNullOrEmpty(URL_actual) Then
                    Clipboard.SetText(Obtener_URL_Historial(False))
                Else
                    Clipboard.SetText(URL_actual)
                End If
            End If
            'CargarElPortapapeles
            If e.Control = True And e.KeyCode = Keys.V Then
                CTRL_ESTA_PRESIONADO = False 'Implementado porque se suele atascar.
                ' Ctrl+V goes through the same fake-click path as list items, using a fixed name
                ' and source address.
                ItemLista_Fake_Click_THREADSAFE("PELLAREL URL Source", "PELLAREL_OPEN_SOURCE://url", New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
            End If
        End If
    End Sub
    ''' <summary>
    ''' Only the first dropped path is written, because of Exit For, and it overwrites any task file
    ''' still waiting. WAITER_NUEVA_TAREA then picks it up, so drops and outside writers of that
    ''' file take the same route.
    ''' </summary>
    Private Sub Inicio_DragDrop(sender As Object, e As DragEventArgs) Handles Me.DragDrop
        On Error Resume Next
        Dim FilesDragged() As String = e.Data.GetData(DataFormats.FileDrop)
        For Each File As String In FilesDragged
            'Replico Archivos/NEW_PELLAREL_TASK.PELLAREL
            System.IO.File.WriteAllText("Archivos/NEW_PELLAREL_TASK.PELLAREL", File, System.Text.Encoding.UTF8)
            Exit For
        Next
    End Sub
    Function AdministrarTareaComandoPELLAREL(COMANDO As String)
        Dim COMANDO_Nombre As String = COMANDO
        COMANDO_Nombre = COMANDO_Nombre.Replace("/", "\")
        If COMANDO_Nombre.Contains("\") Then
            COMANDO_Nombre = COMANDO_Nombre.Remove(0, COMANDO_Nombre.LastIndexOf("\") + 1)
        End If
        If COMANDO.EndsWith(".m3u") Then
            ItemLista_Fake_Click_THREADSAFE(COMANDO_Nombre, "PELLAREL_LIST_BROWSE://" & COMANDO, New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
        Else
            ItemLista_Fake_Click_THREADSAFE(COMANDO_Nombre, COMANDO, New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 0, 0, 0, 0))
        End If
    End Function
    ''' <summary>
    ''' Only file drops get the Link effect; without an effect set here, DragDrop is not raised.
    ''' </summary>
    Private Sub Inicio_DragEnter(sender As Object, e As DragEventArgs) Handles Me.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Link
        End If
    End Sub
    ''' <summary>
    ''' Polls for the task file while nothing is loading. The file is deleted before the command
    ''' runs, so a command that fails is not run again on the next tick. Any exception is swallowed,
    ''' and if the read failed the file stays in place for a retry.
    ''' </summary>
    Private Sub WAITER_NUEVA_TAREA_Tick(sender As Object, e As EventArgs) Handles WAITER_NUEVA_TAREA.Tick
        Try
            'Si la lista no está inicializando
            If reproductor_esta_cargando = False And Descargador_HTML.IsBusy = False And BW_Plugins.IsBusy = False And BW_CargarCodigo_Lista.IsBusy = False Then
                'Si existe un archivo nuevo
                If System.IO.File.Exists("Archivos/NEW_PELLAREL_TASK.PELLAREL") Then
                    'Leemos el nuevo archivo
                    Dim ARCHIVO_TEXTPLAIN_COMANDO As String = System.IO.File.ReadAllText("Archivos/NEW_PELLAREL_TASK.PELLAREL", System.Text.Encoding.UTF8)
                    'BORRAMOS EL ARCHIVO
                    BorrarSiExiste("Archivos/NEW_PELLAREL_TASK.PELLAREL")
                    AdministrarTareaComandoPELLAREL(ARCHIVO_TEXTPLAIN_COMANDO)
                End If
            End If
        Catch
        End Try
    End Sub
    Private Enum ScrollBarDirection
        SB_HORZ = 0
        SB_VERT = 1
        SB_CTL = 2
        SB_BOTH = 3
    End Enum
    ''' <summary>
    ''' The base handler runs first. For message 6 with WParam 1, when LParam is not a handle of a
    ''' control in this application and a restore request is pending, the flag is cleared and the
    ''' window is maximized again if LAST_MAXIMIZE_ORDER_REQUIRED is set.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        MyBase.WndProc(m)
        If m.Msg = 6 Then
            If m.WParam.ToInt32 = 1 Then
                If Control.FromHandle(m.LParam) Is Nothing And NEW_INSTANCE_RESTORE_SENDED = True Then
                    NEW_INSTANCE_RESTORE_SENDED = False
                    If LAST_MAXIMIZE_ORDER_REQUIRED = True Then
                        WindowState = FormWindowState.Maximized
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Builds the shortcut through the late-bound WScript.Shell COM object and returns True once
    ''' Save succeeds. On any exception it writes a console message and returns the default False.
    ''' </summary>
    Private Function CreateShortCut(ByVal TargetPath As String, ByVal TargetArguments As String, ByVal ShortCutPath As String) As Boolean
        Try
            Dim shell As Object = CreateObject("WScript.Shell")
            Dim shortcut = shell.CreateShortcut(ShortCutPath)
            shortcut.TargetPath = TargetPath 'The executable file path
            shortcut.Arguments = TargetArguments 'Arguments format (e.g. The input file "C:\Doc.txt")
            shortcut.WindowStyle = 1
            shortcut.Save()
            Return True
        Catch ex As Exception
            Console.WriteLine("Error al crear acceso directo")
        End Try
    End Function
    ''' <summary>
    ''' One-shot restore: resetting BackColor to Nothing brings back the default color, whose RGB is
    ''' then reused with alpha 200 before the saved background image is set again, and the timer
    ''' stops itself.
    ''' </summary>
    Private Sub VISORLISTASPUBLICO_BACKGROUNDPAINTER_TIMER_Tick(sender As Object, e As EventArgs) Handles VISORLISTASPUBLICO_BACKGROUNDPAINTER_TIMER.Tick
        VisorListasPublico.BackColor = Nothing
        VisorListasPublico.BackColor = System.Drawing.Color.FromArgb(200, VisorListasPublico.BackColor.R, VisorListasPublico.BackColor.G, VisorListasPublico.BackColor.B)
        VisorListasPublico.BackgroundImage = VISORLISTASPUBLICO_BACKGROUNDIMAGE_ACTUAL
        VisorListasPublico.PerformLayout()
        VISORLISTASPUBLICO_BACKGROUNDPAINTER_TIMER.Stop()
    End Sub
    ''' <summary>
    ''' Each scroll event clears the background and restarts the one-second timer, so the background
    ''' comes back only one second after the last scroll.
    ''' </summary>
    Private Sub VisorListasPublico_Scroll(sender As Object, e As ScrollEventArgs) Handles VisorListasPublico.Scroll
        VISORLISTASPUBLICO_BACKGROUNDPAINTER_TIMER.Stop()
        VisorListasPublico.BackColor = Nothing
        VisorListasPublico.BackgroundImage = Nothing
        VisorListasPublico.PerformLayout()
        VISORLISTASPUBLICO_BACKGROUNDPAINTER_TIMER.Interval = 1000
        VISORLISTASPUBLICO_BACKGROUNDPAINTER_TIMER.Start()
    End Sub
    Private Sub VisorListasPublico_MouseWheel(sender As Object, e As MouseEventArgs) Handles VisorListasPublico.MouseWheel

        ' Wheel scrolling clears the background only away from the ends; at Value 0 or at the last
        ' page nothing moves, so nothing is redrawn.
        If VisorListasPublico.VerticalScroll.Value > 0 And VisorListasPublico.VerticalScroll.Value < VisorListasPublico.VerticalScroll.Maximum - VisorListasPublico.ClientRectangle.Height Then VisorListasPublico_Scroll(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Shows a percentage when the server reports a total size, otherwise kilobytes received, for
    ''' example 5120 bytes gives 5 before RedondearNumero. Only list and EPG downloads, told apart
    ''' by the prefix of Descargador_HTML_CONTENIDO_A_TRATAR, update the label.
    ''' </summary>
    Private Sub Descargador_HTML_DownloadProgressChanged(sender As Object, e As DownloadProgressChangedEventArgs) Handles Descargador_HTML.DownloadProgressChanged
        If Descargador_HTML_CONTENIDO_A_TRATAR.StartsWith("PELLAREL_DOWNLOAD_LIST://") Then
            If e.TotalBytesToReceive > 0 Then
                toolstriplabel5.Text = "Descargando lista (" & e.ProgressPercentage & "%)"
            Else
                toolstriplabel5.Text = "Descargando lista (" & RedondearNumero((e.BytesReceived / 1024)) & " KB listos)"
            End If
        End If
        If Descargador_HTML_CONTENIDO_A_TRATAR.StartsWith("PELLAREL_DOWNLOAD_EPG://") Then
            If e.TotalBytesToReceive > 0 Then
                toolstriplabel5.Text = "Descargando EPG (" & e.ProgressPercentage & "%)"
            Else
                toolstriplabel5.Text = "Descargando EPG (" & RedondearNumero((e.BytesReceived / 1024)) & " KB listos)"
            End If
        End If
    End Sub
    Private Delegate Sub AddToControlDelegate(ObjectToAdd As Object)
    Public Delegate Sub dlgTimerEnable(ByRef tmr As System.Windows.Forms.Timer, enable As Boolean)
End Class
