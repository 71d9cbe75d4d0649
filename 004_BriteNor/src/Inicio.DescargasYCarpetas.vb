' Runs external download and stream tools and turns their console output into progress updates on
' download items. When the stream tool reports certain failures, it restarts playback with a
' changed URL. IniciarProcesoOutput starts a process with redirected, hidden streams and attaches
' the handler chosen by TIPO. ProcessOutputHandler_Descarga then sends each line to the window's
' thread and parses it according to the executable the process runs, using StartInfo.Verb as a
' per-process state flag. The rest of the file covers folder browsing, which builds an M3U text
' and hands it to a background worker, along with the loading-indicator image, tray notifications
' and HTML requests through Descargador_HTML.
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions
Imports System.Threading

Partial Public Class Inicio
    Inherits System.Windows.Forms.Form

    Public ruta_guardado_actual As String
    ''' <summary>
    ''' Shared by every instance of the form and replaced with an empty builder on each
    ''' IniciarProcesoOutput call.
    ''' </summary>
    Private Shared processOutput As Text.StringBuilder

    Friend WithEvents Label8 As Label
    ''' <summary>
    ''' Stopped by the output handler when a stream process is killed for a retry, so the timer does
    ''' not keep acting on the dead process.
    ''' </summary>
    Friend WithEvents Requisador_Descarga_LiveStreamer As System.Windows.Forms.Timer
    Friend WithEvents Requisador_Descarga_YouTube As System.Windows.Forms.Timer
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents PictureBox7 As PictureBox
    Friend WithEvents PictureBox3 As PictureBox
    Friend WithEvents PictureBox8 As PictureBox
    Friend WithEvents PictureBox10 As PictureBox
    Friend WithEvents PictureBox9 As PictureBox
    Friend WithEvents PictureBox11 As PictureBox
    ''' <summary>
    ''' Counts down the balloon time set in MostrarAvisoBarraNotificaciones and then hides the tray
    ''' icon.
    ''' </summary>
    Friend WithEvents Ocultar_IconoNotificaciones As System.Windows.Forms.Timer

    ''' <summary>
    ''' Parses one output or error line from a download process. It dispatches on the executable
    ''' name. Progress text goes to ActualizarItemDescarga keyed by the process Id, and saved paths
    ''' go in the third argument. Failure messages stop timers, kill the process pair and re-click
    ''' the last item through ItemLista_Fake_Click_THREADSAFE with a prefixed URL.
    ''' </summary>
    Public Sub ProcessOutputHandler_Descarga(sendingProcess As Process, outLine As DataReceivedEventArgs)
        ' Any failing step is skipped and the next statement runs. For example, a Remove with a -1
        ' index when a marker is missing, or GetProcessById on an exited process, does not stop
        ' the handler.
        On Error Resume Next
        ' Lines arrive on a thread-pool thread and are handled on the window's thread, in order.
        If InvokeRequired Then
            BeginInvoke(New Action(Of Process, DataReceivedEventArgs)(AddressOf ProcessOutputHandler_Descarga), sendingProcess, outLine)
            ' Without this exit the line would also be parsed here on the worker thread, as well
            ' as by the queued call.
            Exit Sub
        End If
        ' An empty FileName marks a process already handed off for relaunch, so any lines it still
        ' emits are ignored.
        If String.IsNullOrEmpty(sendingProcess.StartInfo.FileName) Then
            Exit Sub
        End If
        Dim OUTPUT_TEXT As String = outLine.Data
        ' Verb serves as the per-process state ("STATE_OK", "TITLE_OK"), so it is made to hold a
        ' string before the comparisons below.
        If String.IsNullOrEmpty(sendingProcess.StartInfo.Verb) Then
            sendingProcess.StartInfo.Verb = ""
        End If

        If String.IsNullOrEmpty(OUTPUT_TEXT) = False Then 'Compruebo primero que la linea no esté vacía
            Dim Logging As Boolean = False 'Por problemas al sacar información bien no actualizo correctamente la barra de progreso, es debido a que la actualización del output de la consola se debe a varia variables y no son constantes
            If Logging = True Then 'DEV
                Directory.CreateDirectory(url_trabajo_app + "/Logs") 'LOG

                Dim PELLAREL_OUTPUT_PATH As String = url_trabajo_app & "/Logs/" & sendingProcess.ProcessName & "_" & sendingProcess.Id & ".txt" 'LOG
                Me.CREAR_ARCHIVO_SI_NO_EXISTE(PELLAREL_OUTPUT_PATH)
                Dim writer As New StreamWriter(PELLAREL_OUTPUT_PATH, True) '' LOG
                writer.WriteLine(OUTPUT_TEXT)
                writer.Close()
            End If
            ' VB's And does not short-circuit, so both tests are always evaluated.
            If sendingProcess.StartInfo.FileName.ToLower.EndsWith("python.exe") And sendingProcess.StartInfo.Arguments.Contains("Streamlink.py") Then 'Si el proceso está usando python y Streamlink.py
                If OUTPUT_TEXT.Contains("error: This plugin does not support protected videos, try youtube-dl instead") Then
                    Dim URL_Reintento As String = Leer_TAG_Item(ultimo_item_lista_clickeado.tag, "URL")
                    URL_Reintento = "YTDL_DOWNLOAD://" + URL_Reintento

                    toolstrip3.Visible = False

                    Requisador_Descarga_LiveStreamer.Stop()
                    Requisador_Livestreamer.Stop()
                    Requisador_Reproductor.Stop()

                    ' Kills the process whose Id ObtenerPID_PLAYERMASTER returns for this stream
                    ' process, then the stream process itself.
                    Dim PlayerMaster_PID As Integer = ObtenerPID_PLAYERMASTER(sendingProcess.Id)
                    Process.GetProcessById(PlayerMaster_PID).Kill()
                    sendingProcess.Kill()

                    reproductor_esta_cargando = False

                    ItemLista_Fake_Click_THREADSAFE(ultimo_item_lista_clickeado.text, URL_Reintento, New System.Windows.Forms.MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
                End If
                If OUTPUT_TEXT.Contains("Could not open stream") Or OUTPUT_TEXT.Contains("No streams found on this URL") Or OUTPUT_TEXT.Contains("No data returned from stream") Then
                    If OUTPUT_TEXT.Contains("Attempted to play a variant playlist, use") Then
                        Dim URL_Reintento As String = Leer_TAG_Item(ultimo_item_lista_clickeado.tag, "URL")
                        URL_Reintento = URL_Reintento.Replace("hls://", "hlsvariant://")


                        toolstrip3.Visible = False

                        Requisador_Descarga_LiveStreamer.Stop()
                        Requisador_Livestreamer.Stop()
                        Requisador_Reproductor.Stop()

                        Dim PlayerMaster_PID As Integer = ObtenerPID_PLAYERMASTER(sendingProcess.Id)
                        Process.GetProcessById(PlayerMaster_PID).Kill()
                        sendingProcess.Kill()

                        reproductor_esta_cargando = False

                        sendingProcess.StartInfo.FileName = "" 'Para que el requisador del livestreamer lo detecte como listo para relanzarse
                        ItemLista_Fake_Click_THREADSAFE(ultimo_item_lista_clickeado.text, URL_Reintento, New System.Windows.Forms.MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
                    End If

                    ' Runs for every message matched above, including after the retry branch.
                    ' There the processes are already killed, and any error here is passed over by
                    ' On Error Resume Next.
                    Dim PlayerMaster_PID2 As Integer = ObtenerPID_PLAYERMASTER(sendingProcess.Id)
                    Process.GetProcessById(PlayerMaster_PID2).Kill()
                    sendingProcess.Kill()
                End If
                ' Example: "[download] Written 12.5 MB (1m05s @ 1.2 MB/s)" is cut at the last " @
                ' " to "[download] Written 12.5 MB (1m05s", then everything up to the last "(" is
                ' dropped, leaving "1m05s".
                If OUTPUT_TEXT.Contains("[download]") And OUTPUT_TEXT.Contains("] Written ") Then
                    ' The first progress line marks the process STATE_OK and records "Id:" in
                    ' Lista_Procesos_Reproduccion exactly once.
                    If sendingProcess.StartInfo.Verb <> "STATE_OK" Then
                        sendingProcess.StartInfo.Verb = "STATE_OK"
                        Lista_Procesos_Reproduccion.Add(sendingProcess.Id & ":")
                    End If
                    Dim TrimmedLine As String = OUTPUT_TEXT.Remove(OUTPUT_TEXT.LastIndexOf(" @ "))
                    TrimmedLine = TrimmedLine.Remove(0, TrimmedLine.LastIndexOf("(") + 1)

                    ActualizarItemDescarga(sendingProcess.Id, TrimmedLine)
                End If
            End If
            If sendingProcess.StartInfo.FileName.ToLower.EndsWith("youtube-dl.exe") Then  'http://stackoverflow.com/questions/28804169/how-to-capture-console-output-with-the-exact-same-timing-using-youtube-dl
                ' And binds tighter than Or, so this reads as "[download]" plus either ("% of "
                ' and " ETA ") or " at ".
                If OUTPUT_TEXT.Contains("[download]") And (OUTPUT_TEXT.Contains("% of ") And OUTPUT_TEXT.Contains(" ETA ") Or OUTPUT_TEXT.Contains(" at ")) Then
                        If sendingProcess.StartInfo.Verb <> "STATE_OK" Then
                            sendingProcess.StartInfo.Verb = "STATE_OK"
                            Lista_Procesos_Reproduccion.Add(sendingProcess.Id & ":")
                        End If
                        Dim TrimmedLine As String = "Desconocido"

                    ' Example: "[download]  45.3% of 10.00MiB at 1.00MiB/s ETA 00:05" is cut after
                    ' "%" and then after the last space, giving "45.3%".
                    If OUTPUT_TEXT.Contains("% of ") And OUTPUT_TEXT.Contains(" ETA ") Then
                        TrimmedLine = OUTPUT_TEXT.Remove(OUTPUT_TEXT.IndexOf("%") + 1)
                        TrimmedLine = TrimmedLine.Remove(0, TrimmedLine.LastIndexOf(" ") + 1)
                    End If
                    ' If the line also holds " at ", this result replaces the one above. For the
                    ' same example, removing through "] " and cutting at the last " at " gives "
                    ' 45.3% of 10.00MiB".
                    If OUTPUT_TEXT.Contains(" at ") Then
                        TrimmedLine = OUTPUT_TEXT.Remove(0, OUTPUT_TEXT.IndexOf("]") + 2)
                        TrimmedLine = TrimmedLine.Remove(TrimmedLine.LastIndexOf(" at "))
                    End If

                    ' Strips the leading padding that the right-aligned percentage leaves, so the
                    ' example above becomes "45.3% of 10.00MiB".
                    While TrimmedLine.StartsWith(" ")
                        TrimmedLine = TrimmedLine.Remove(0, 1)
                    End While

                    ActualizarItemDescarga(sendingProcess.Id, TrimmedLine)

                End If
                ' Example: "Output #0, mp4, to 'file:C:\x.mp4':" drops everything through the
                ' 9-character "to 'file:" and cuts at the last quote, giving the path "C:\x.mp4".
                If OUTPUT_TEXT.Contains("Output") And OUTPUT_TEXT.Contains(", to 'file:") Then
                    Dim TrimmedLine As String = OUTPUT_TEXT.Remove(0, OUTPUT_TEXT.IndexOf("to 'file:") + 9)
                    TrimmedLine = TrimmedLine.Remove(TrimmedLine.LastIndexOf("'"))
                    ActualizarItemDescarga(sendingProcess.Id, "", TrimmedLine)
                End If
                ' Example: "frame= 100 fps= 25 size= 1024kB time=00:00:04.00 bitrate=..." keeps
                ' the text after "time=" up to the next space, giving "00:00:04.00" as the
                ' progress.
                If OUTPUT_TEXT.Contains("frame=") And OUTPUT_TEXT.Contains("fps=") And OUTPUT_TEXT.Contains("size=") And OUTPUT_TEXT.Contains("time=") Then
                    Dim TrimmedLine As String = OUTPUT_TEXT.Remove(0, OUTPUT_TEXT.IndexOf("time=") + 5)
                    TrimmedLine = TrimmedLine.Remove(TrimmedLine.IndexOf(" "))
                    ActualizarItemDescarga(sendingProcess.Id, TrimmedLine)
                End If
                If OUTPUT_TEXT.Contains("[ffmpeg]") And OUTPUT_TEXT.Contains(" into """) Then
                    ' The 7 characters removed after the match are ' into "'. For '[ffmpeg]
                    ' Merging formats into "name.mp4"', the result is "name.mp4" once the final
                    ' quote is cut.
                    Dim TrimmedLine As String = OUTPUT_TEXT.Remove(0, OUTPUT_TEXT.IndexOf(" into """) + 7)
                    TrimmedLine = TrimmedLine.Remove(TrimmedLine.LastIndexOf(""""c))
                    ActualizarItemDescarga(sendingProcess.Id, "", TrimmedLine)
                End If
                If OUTPUT_TEXT.Contains("Destination:") Then
                    ' "Destination:" is 12 characters, and the +13 also drops the following space.
                    ' So "[download] Destination: video.mp4" becomes "video.mp4".
                    Dim TrimmedLine As String = OUTPUT_TEXT.Remove(0, OUTPUT_TEXT.IndexOf("Destination:") + 13)
                    ActualizarItemDescarga(sendingProcess.Id, "", TrimmedLine)
                End If
                If OUTPUT_TEXT.Contains("has already been downloaded") Then
                    toolstrip3.Visible = False

                    Requisador_Descarga_YouTube.Stop()

                    Dim PlayerMaster_PID As Integer = ObtenerPID_PLAYERMASTER(sendingProcess.Id)
                    Process.GetProcessById(PlayerMaster_PID).Kill()
                    sendingProcess.Kill()

                    reproductor_esta_cargando = False

                    Dim MsgEnviado As String = "PELLAREL_MSGBOX://La descarga solicitada ya estaba finalizada."
                    ItemLista_Fake_Click_THREADSAFE(ultimo_item_lista_clickeado.text, MsgEnviado, New System.Windows.Forms.MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
                End If
            End If
            If sendingProcess.StartInfo.FileName.ToLower.EndsWith("node.exe") Then 'TORRENTS
                If OUTPUT_TEXT.Contains("FULL_PATH_PELLAREL_OUTPUT://") Then
                    ' Only the first path line is taken. After it, Verb is TITLE_OK and later
                    ' lines are skipped.
                    If sendingProcess.StartInfo.Verb <> "TITLE_OK" Then
                        ' Keeps the text after the first "://", which is the path carried by the
                        ' marker.
                        Dim TrimmedLine As String = OUTPUT_TEXT.Remove(0, OUTPUT_TEXT.IndexOf("://") + 3)
                        ruta_guardado_actual = TrimmedLine
                        sendingProcess.StartInfo.Verb = "TITLE_OK"
                    End If
                End If
                ' These lines carry ANSI colour sequences. The amount downloaded is the text after
                ' "[1m", up to the escape character just before the next "[". The -1 drops that
                ' escape character. If no FULL_PATH_PELLAREL_OUTPUT line came first, the title falls
                ' back to "Peerflix Torrent".
                If OUTPUT_TEXT.Contains("[33minfo") And OUTPUT_TEXT.Contains("[32mdownloaded") Then
                    If sendingProcess.StartInfo.Verb <> "TITLE_OK" Then
                        sendingProcess.StartInfo.Verb = "TITLE_OK"
                        ruta_guardado_actual = "Peerflix Torrent"
                    End If
                    Dim TrimmedLine As String = OUTPUT_TEXT.Remove(0, OUTPUT_TEXT.IndexOf("[32mdownloaded"))
                    TrimmedLine = TrimmedLine.Remove(0, TrimmedLine.IndexOf("[1m") + 3)
                    TrimmedLine = TrimmedLine.Remove(TrimmedLine.IndexOf("[") - 1)
                    ActualizarItemDescarga(sendingProcess.Id, TrimmedLine)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Starts the process with redirected output, error and input, and no window. UseShellExecute
    ''' must be False for redirection to work. TIPO "reproduccion" or "descarga" decides which
    ''' handler receives the lines, and any other value attaches no handler. The process must not
    ''' have been started already.
    ''' </summary>
    Public Sub IniciarProcesoOutput(process As Process, TIPO As String)

        processOutput = New Text.StringBuilder()

        With process
            .EnableRaisingEvents = True
            With .StartInfo
                .RedirectStandardOutput = True
                .RedirectStandardError = True
                .RedirectStandardInput = True
                .UseShellExecute = False
                .WindowStyle = ProcessWindowStyle.Hidden
                .CreateNoWindow = True
            End With
            If TIPO = "reproduccion" Then
                AddHandler .ErrorDataReceived, AddressOf ProcessOutputHandler_Reproduccion
                AddHandler .OutputDataReceived, AddressOf ProcessOutputHandler_Reproduccion
            End If
            If TIPO = "descarga" Then
                AddHandler .ErrorDataReceived, AddressOf ProcessOutputHandler_Descarga
                AddHandler .OutputDataReceived, AddressOf ProcessOutputHandler_Descarga
            End If
            ' Start must come before BeginErrorReadLine and BeginOutputReadLine, which only work
            ' on a running process with redirected streams.
            .Start()
            .BeginErrorReadLine()
            .BeginOutputReadLine()

        End With
    End Sub
    ''' <summary>
    ''' Deletes the file only when it exists. The function sets no return value, so it returns
    ''' Nothing.
    ''' </summary>
    Public Function BorrarSiExiste(ByVal RutaOrigen As String)
        If File.Exists(RutaOrigen) Then File.Delete(RutaOrigen)
    End Function
    Public Function Actualizar_AnimarIndicadorCarga()
        ' Only the exact text "Habilitado" turns animation on. Any other value, including a
        ' missing one, turns it off.
        If Leer_Settings("Archivos/Opciones.PELLAREL", "PELLAREL_ANIMAR_INDICADOR_CARGA") = "Habilitado" Then
            AnimarIndicadorCarga = True
        Else
            AnimarIndicadorCarga = False
        End If
    End Function
    ''' <summary>
    ''' Chooses the loading indicator image from the PELLAREL_CAMBIAR_INDICADOR_CARGA setting. For
    ''' "Nyan Cat", PictureBox1 is the default and a matching day and month replace it. A setting
    ''' that matches none of the options leaves the current image unchanged.
    ''' </summary>
    Public Function RevisarHolidays()
        Dim PerritoCargando_Opcion As String = Leer_Settings("Archivos/Opciones.PELLAREL", "PELLAREL_CAMBIAR_INDICADOR_CARGA") 'Obtengo la opción del .pellarel que he elegido
        If PerritoCargando_Opcion = "Nyan Cat" Then 'Si he eligido Nyan Cat
            Dim dia_actual As Integer = Date.Now.Day 'Obtenemos el dia del calendario del sistema
            Dim mes_actual As Integer = Date.Now.Month 'Obtenemos el mes del calendario del sistema
            PerritoCargando.Image = PictureBox1.Image
            If dia_actual = 1 And mes_actual = 1 Then 'Si el día actual es Año Nuevo
                PerritoCargando.Image = PictureBox10.Image
            End If
            If dia_actual = 14 And mes_actual = 2 Then ' Si el día actual es San Valentin
                PerritoCargando.Image = PictureBox8.Image
            End If
            If dia_actual = 1 And mes_actual = 10 Then ' Si el dia actual es el primer día del apocalipsis zombie
                PerritoCargando.Image = PictureBox11.Image
            End If
            If dia_actual = 12 And mes_actual = 10 Then ' Si el dia actual es el Día de la hispanidad
                PerritoCargando.Image = PictureBox9.Image
            End If
            If dia_actual = 31 And mes_actual = 10 Then 'Si el día actual es 31 de Octubre
                PerritoCargando.Image = PictureBox3.Image

            End If
            If dia_actual = 25 And mes_actual = 12 Then 'Si el dia actual es 25 de Diciembre
                PerritoCargando.Image = PictureBox7.Image
            End If

        End If
        If PerritoCargando_Opcion = "Pug" Then
            PerritoCargando.Image = PictureBox22.Image
        End If
        If PerritoCargando_Opcion = "Jake" Then
            ' Controls.Find with True searches nested controls. GetRandom(1, 2) yields
            ' "jake_anim1" or "jake_anim2", and the (0) index fails if no control has that name.
            PerritoCargando.Image = DirectCast(Panel10.Controls.Find("jake_anim" & GetRandom(1, 2), True)(0), PictureBox).Image
        End If
        If PerritoCargando_Opcion = "Navidad" Then
            PerritoCargando.Image = DirectCast(Panel13.Controls.Find("xmas_anim" & GetRandom(1, 3), True)(0), PictureBox).Image
        End If
        If PerritoCargando_Opcion = "Halloween" Then
            PerritoCargando.Image = DirectCast(Panel11.Controls.Find("halloween_anim" & GetRandom(1, 3), True)(0), PictureBox).Image

        End If
        If PerritoCargando_Opcion = "Ninguno" Then
            PerritoCargando.Image = Nothing
        End If

    End Function

    Function GetRandom(ByVal Min As Integer, ByVal Max As Integer) As Integer
        ' by making Generator static, we preserve the same instance
        ' '  of Random rather than create a new instance each time.
        Static Generator As System.Random = New System.Random()
        ' Random.Next excludes its upper bound, so Max + 1 makes Max reachable. GetRandom(1, 3)
        ' returns 1, 2 or 3.
        Return Generator.Next(Min, Max + 1)
    End Function
    ''' <summary>
    ''' Shows a balloon from the tray icon and arranges for the icon to hide TiempoMS after the
    ''' latest call. TiempoMS must be above zero, because a Windows Forms Timer rejects smaller
    ''' intervals.
    ''' </summary>
    Public Function MostrarAvisoBarraNotificaciones(Titulo As String, Mensaje As String, Icono As System.Windows.Forms.ToolTipIcon, TiempoMS As Integer)
        'Aquí mostraremos la notificación con el mensaje especificado
        icono_notificaciones.Visible = True
        ' The tray icon takes the form's own icon.
        icono_notificaciones.Icon = Icon
        icono_notificaciones.ShowBalloonTip(TiempoMS, Titulo, Mensaje, Icono)
        ' Stopping before setting the interval restarts the countdown, so an earlier balloon's
        ' timer cannot hide the icon early.
        Ocultar_IconoNotificaciones.Stop()
        Ocultar_IconoNotificaciones.Interval = TiempoMS
        Ocultar_IconoNotificaciones.Start()
    End Function
    Private Sub Ocultar_IconoNotificaciones_Tick(sender As Object, e As EventArgs) Handles Ocultar_IconoNotificaciones.Tick
        'Ocultar icono
        icono_notificaciones.Visible = False
        Ocultar_IconoNotificaciones.Stop()
    End Sub
    Public Function ContarOcurrencias(ByVal StringToSearch As String, ByVal StringToFind As String) As Long
        ' Split returns one more part than there are matches, so UBound equals the count. For
        ' "a,b,c" and ",", there are 3 parts and UBound is 2. An empty StringToFind makes Len
        ' zero, the If is skipped, and the result stays 0.
        If Len(StringToFind) Then ContarOcurrencias = UBound(Split(StringToSearch, StringToFind))
    End Function
    Function CleanInput(strIn As String) As String
        'http://stackoverflow.com/questions/828408/how-do-i-sanitize-user-input-in-a-asp-net-page
        ' Replace invalid characters with empty strings.
        Try
            ' Keeps only word characters, dots, @ and hyphens, so "my file!.mp4" becomes
            ' "myfile.mp4".
            Return Regex.Replace(strIn, "[^\w\.@-]", "")
            ' If we timeout when replacing invalid characters,
            ' we should return Empty.
        Catch e As System.Text.RegularExpressions.RegexMatchTimeoutException
            Return String.Empty
        End Try
    End Function
    ''' <summary>
    ''' Writes and deletes an empty file in the current working directory, since the path is
    ''' relative. Any exception from either step returns False.
    ''' </summary>
    Public Function Averiguar_Permisos_Escritura() As Boolean
        'Esta función nos servirá para comprobar su tenemos permisos de escritura en la carpeta donde se ejecuta Ron, en este caso el objetivo es
        'Determinar si Ron ha sido extraido por el usuario correctamente y se ha dejado en unidades extraibles o con s.o. desactualizados o protegidos

        Try
            File.WriteAllText("TEST.pellarel", "", System.Text.Encoding.UTF8) 'Hacemos un archivo .pellarel tonto con el que comprobaremos si nos da error o no
            File.Delete("TEST.pellarel")
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Kills every running process whose name matches the player set in CHANGE_PLAYER, ignoring
    ''' case. Errors such as an access-denied Kill are skipped.
    ''' </summary>
    Public Function Finalizar_Reproductor_Acual()
        On Error Resume Next
        'Aqui solo mataremos el proceso del reproductor actual
        Dim Reproductor As String = Leer_Settings("Archivos/Opciones.PELLAREL", "CHANGE_PLAYER") 'Obtengo ruta y nombre del reproductor
        ' Any value other than "MPV" is treated as a full path, and its directory and extension
        ' are stripped. "C:\Players\player.exe" becomes "player", while "MPV" is matched as "mpv".
        If Not Reproductor = "MPV" Then
            Reproductor = Reproductor.Remove(0, Reproductor.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)
            Reproductor = Reproductor.Remove(Reproductor.LastIndexOf("."))
        End If

        Reproductor = Reproductor.ToLower
        For Each P As Process In Process.GetProcesses() 'Hago un bucle por todos los procesos abiertos
            If P.ProcessName.ToLower = Reproductor Then 'Si encuentro el proceso del reproductor
                P.Kill() 'Lo mato
            End If
        Next
    End Function
    ''' <summary>
    ''' Returns a new bitmap Espaciado pixels wider, with the original drawn at its own size on the
    ''' left and an empty strip on the right. The input bitmap is disposed here, so callers must not
    ''' use it afterwards.
    ''' </summary>
    Public Function EspaciarImagen_A_Derecha(ByVal ImagenOriginal As Bitmap, ByVal Espaciado As Integer) As Bitmap
        Dim imagen As Bitmap = ImagenOriginal
        Dim imagen_modificada As New Bitmap(imagen.Width + Espaciado, imagen.Height)

        Dim g As Graphics = Graphics.FromImage(imagen_modificada)
        g.DrawImage(imagen, 0, 0, imagen_modificada.Width - Espaciado, imagen_modificada.Height) 'Dibujamos la imagen original dejando el espacio a la derecha
        imagen.Dispose()
        g.Dispose()

        Return imagen_modificada
    End Function
    ''' <summary>
    ''' Hides the side panel and shows the second burger button, which reverses this in
    ''' Label7_Click.
    ''' </summary>
    Public Sub Label2_Click(sender As Object, e As EventArgs) Handles BURGERMENU_BUTTON_1.Click
        Panel1.Hide()
        BURGERMENU_BUTTON_2.Visible = True
    End Sub

    Private Sub Label7_Click(sender As Object, e As EventArgs) Handles BURGERMENU_BUTTON_2.Click
        BURGERMENU_BUTTON_2.Visible = False
        Panel1.Show()
    End Sub
    Private Sub Panel2_Click(sender As Object, e As EventArgs) Handles Panel2.Click
        TextBox1.Focus()
    End Sub

    ''' <summary>
    ''' Label8 sits over the disabled search box as a placeholder. Clicking it enables the box and
    ''' gives it focus.
    ''' </summary>
    Private Sub Label8_Click(sender As Object, e As EventArgs) Handles Label8.Click
        Label8.Hide()
        TextBox1.Enabled = True
        TextBox1.Focus()
    End Sub
    ''' <summary>
    ''' An empty box goes back to the placeholder state. Button5 and FullSearchBTN stay visible if
    ''' focus moved to one of them, so their click still lands.
    ''' </summary>
    Private Sub TextBox1_LostFocus(sender As Object, e As EventArgs) Handles TextBox1.LostFocus
        If TextBox1.Text = "" Then
            TextBox1.Enabled = False
            Label8.Show()
            If Not Button5.Focused And Not FullSearchBTN.Focused Then
                Button5.Hide()
                FullSearchBTN.Hide()
            End If

        End If
    End Sub
    ''' <summary>
    ''' Compares the extension in upper case against the list, so "clip.mkv" gives ".MKV" and
    ''' matches. A path without an extension gives "", which never matches.
    ''' </summary>
    Private Shared Function DeterminarSiArchivoEsVideoOAudio(ByVal Ruta As String) As Boolean
        Dim MediaExtensions() As String = {".WAV", ".WMA", ".MP3", ".OGG", ".AVI", ".MP4", ".MP4A", ".DIVX", ".WMV", ".MKV", ".TS", ".WEBM", ".MOV", ".FLV", ".3GP", ".M4V", ".MPG", ".MPEG", ".VOB", ".TORRENT"}

        Return -1 <> Array.IndexOf(MediaExtensions, Path.GetExtension(Ruta).ToUpperInvariant())

    End Function
    ''' <summary>
    ''' Lists a folder by building M3U text: subfolders first, then .m3u/.m3u8 lists and media
    ''' files. That text is written to a temporary list file and loaded through
    ''' BW_CargarCodigo_Lista. A missing folder shows an error item and an open-folder item instead.
    ''' </summary>
    Public Sub Buscar_CarpetasyArchivos_A_VisordeListas(ByVal Ruta As String)
        ' A drive root such as "D:\" becomes "D:".
        If Ruta.EndsWith(":\") Then 'Si la ruta Indicada que has clickeado es el la raiz de una unidad te la conviertoa una entendible por IO.Directory,vb
            Ruta = Ruta.Replace(":\", ":")
        End If
        If Not Directory.Exists(Ruta) Then 'Si no existe la carpeta solicita
            VisorListasPublico.Controls.Clear()
            ULTIMA_PESTAÑA_CLICKEADA.Text = "Error"
            AgregarItem_ListaActual("La carpeta solicitada no existe",
                                    "PELLAREL_NULL",
                                    CrearImageText(WebUtility.HtmlDecode("&#xE88E;"), COLOR_ICONOS_GENERICOS, 100))

            AgregarItem_ListaActual("¿Abrir otra carpeta?",
                                    "PELLAREL_OPEN_SOURCE://localfolder",
                                    CrearImageText(WebUtility.HtmlDecode("&#xE2C7;"), COLOR_ICONOS_GENERICOS, 100))

        Else
            Dim di As New DirectoryInfo(Ruta)
            Dim archivos As FileInfo()
            Dim directorios As DirectoryInfo()

            archivos = di.GetFiles()
            directorios = di.GetDirectories()
            ' Each entry is an #EXTINF line, carrying an internal logo marker and the display
            ' name, followed by a line holding the target.
            Dim lista_creada As String = "#EXTM3U" + vbNewLine
            For Each dri As DirectoryInfo In directorios
                ' The PELLAREL_TEMP_LIST folder is hidden from the listing.
                If Not dri.Name.ToUpper = "PELLAREL_TEMP_LIST" Then
                    ' Keeps the window responsive while large folders are walked.
                    Application.DoEvents()
                    Dim Nombre As String = dri.Name
                    Dim Ruta_Completa_Carpeta As String = dri.FullName
                    Ruta_Completa_Carpeta = Ruta_Completa_Carpeta.Replace(Directory.GetCurrentDirectory + IO.Path.DirectorySeparatorChar, "")
                    Ruta_Completa_Carpeta = "PELLAREL_FOLDER_BROWSE://" + Ruta_Completa_Carpeta
                    lista_creada = lista_creada + "#EXTINF:-1 tvg-logo=""PELLAREL_INTERNAL_LOGO://Picturebox5""," + Nombre + vbNewLine + Ruta_Completa_Carpeta + vbNewLine
                End If
            Next

            For Each fi As FileInfo In archivos
                Application.DoEvents()
                ' EndsWith here is case-sensitive, so ".M3U" files are not listed as playlists.
                If fi.Name.EndsWith(".m3u") Or fi.Name.EndsWith(".m3u8") Then
                    Dim Nombre As String = fi.Name, Ruta_Completa_Lista As String = fi.FullName
                    Nombre = Nombre.Remove(Nombre.LastIndexOf("."))
                    Ruta_Completa_Lista = Ruta_Completa_Lista.Replace(Directory.GetCurrentDirectory + IO.Path.DirectorySeparatorChar, "")
                    Ruta_Completa_Lista = "PELLAREL_LIST_BROWSE://" + Ruta_Completa_Lista
                    lista_creada = lista_creada + "#EXTINF:-1 tvg-logo=""PELLAREL_INTERNAL_LOGO://Picturebox4""," + Nombre + vbNewLine + Ruta_Completa_Lista + vbNewLine
                End If

                ' Media files keep their full path, with no prefix, as the target.
                If DeterminarSiArchivoEsVideoOAudio(fi.FullName) Then
                    Dim Nombre As String = fi.Name
                    Nombre = Nombre.Remove(Nombre.LastIndexOf("."))
                    Dim Ruta_Completa_Archivo As String = fi.FullName
                    lista_creada = lista_creada + "#EXTINF:-1 tvg-logo=""PELLAREL_INTERNAL_LOGO://Picturebox2""," + Nombre + vbNewLine + Ruta_Completa_Archivo + vbNewLine

                End If
            Next
            Dim NOMBRE_CARPETA As String
            ' The history name is the last path segment. A root such as "D:" has no separator and
            ' is used whole.
            If Ruta.Contains(IO.Path.DirectorySeparatorChar) Then
                NOMBRE_CARPETA = Ruta.Remove(0, Ruta.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)
            Else
                NOMBRE_CARPETA = Ruta
            End If

            Dim RUTA_ARCHIVO_VOLATIL_COMPLETA As String = Obtener_PELLAREL_TMP_LIST_ACTUAL()

            File.WriteAllText(RUTA_ARCHIVO_VOLATIL_COMPLETA, lista_creada, System.Text.Encoding.UTF8)


            ' The worker gets the file path, and the list is loaded from that file rather than
            ' from the string.
            BW_CargarCodigo_Lista.RunWorkerAsync(RUTA_ARCHIVO_VOLATIL_COMPLETA)


            ' Resets the viewer's paging position, category and search filter, so the new list
            ' starts unfiltered from the first line.
            Agregar_TAG_Item(VisorListasPublico.Tag, "ULTIMA_LINEA_INDEXADA", 0)
            Agregar_TAG_Item(VisorListasPublico.Tag, "CATEGORIA_LISTA_ACTUAL_SELECCIONADA", String.Empty)
            Agregar_TAG_Item(VisorListasPublico.Tag, "FULLSEARCH_LISTA_ACTUAL_SELECCIONADA", String.Empty)

            Agregar_Al_Historial(NOMBRE_CARPETA, "PELLAREL_FOLDER_BROWSE://" + Ruta)
        End If
    End Sub
    ''' <summary>
    ''' Starts an asynchronous download and returns Nothing at once. The page text arrives through
    ''' Descargador_HTML's completion event, and the URL itself is sent as the Referer.
    ''' </summary>
    Public Function GetPageHTMLNormal(ByVal URL As String)
        On Error Resume Next
        Me.Descargador_HTML.Headers(HttpRequestHeader.Referer) = URL
        Me.Descargador_HTML.Headers(HttpRequestHeader.UserAgent) = UserAgent_1
        Me.Descargador_HTML.Encoding = System.Text.Encoding.UTF8
        ' WebClient does not allow a second operation while one is running. Such an error, like a
        ' malformed URL, is skipped by On Error Resume Next, and no request is made.
        Me.Descargador_HTML.DownloadStringAsync(New Uri(URL))
        Return Nothing
    End Function
    Public Function GetPageHTMLCustom(ByVal URL As String, ByVal UserAgent_Custom As String, ByVal Referer_Custom As String, Optional ByVal Cookie As String = Nothing) As String
        On Error Resume Next
        ' In VB, comparing a string with Nothing treats Nothing as "", so an empty cookie is
        ' skipped just like a missing one.
        If Not Cookie = Nothing Then Me.Descargador_HTML.Headers(HttpRequestHeader.Cookie) = Cookie
        Me.Descargador_HTML.Headers(HttpRequestHeader.Referer) = Referer_Custom
        Me.Descargador_HTML.Headers(HttpRequestHeader.UserAgent) = UserAgent_Custom
        Me.Descargador_HTML.Encoding = System.Text.Encoding.UTF8
        If URL.EndsWith(".m3u8") Then
            Me.Descargador_HTML.Headers.Add("Accept", "*/*")
        End If
        Me.Descargador_HTML.DownloadStringAsync(New Uri(URL))
        Return Nothing
    End Function

    ''' <summary>
    ''' Sends a form-encoded POST and waits for the response while still pumping window messages, so
    ''' the caller receives the body directly. If the request fails, Result raises an error that On
    ''' Error Resume Next skips, and the function returns Nothing.
    ''' </summary>
    Public Function GetPageHTMLCustom_POST(ByVal POST As String, ByVal URL As String, ByVal UserAgent_Custom As String, ByVal Referer_Custom As String, ByVal Cookies As String) As String
        On Error Resume Next
        ' Clears headers left by earlier calls on the shared client, so only the ones set below
        ' are sent.
        Me.Descargador_HTML.Headers.Clear()

        Me.Descargador_HTML.Headers(HttpRequestHeader.Referer) = Referer_Custom
        Me.Descargador_HTML.Headers(HttpRequestHeader.UserAgent) = UserAgent_Custom
        Me.Descargador_HTML.Headers(HttpRequestHeader.Cookie) = Cookies

        Me.Descargador_HTML.Headers.Add("Content-Type: application/x-www-form-urlencoded")
        Me.Descargador_HTML.Encoding = System.Text.Encoding.UTF8
        Dim TareaSubida As Task(Of String) = Me.Descargador_HTML.UploadStringTaskAsync(URL, POST)
        ' Loops until the upload task finishes, calling DoEvents so the window keeps handling
        ' input and painting. A Nothing task skips the loop.
        While TareaSubida IsNot Nothing AndAlso Not TareaSubida.IsCompleted
            Application.DoEvents()
        End While
        Return TareaSubida.Result

    End Function


End Class
