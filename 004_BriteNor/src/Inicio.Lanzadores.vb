Imports System.IO
Imports System.IO.Compression
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Threading

Partial Public Class Inicio
    Inherits System.Windows.Forms.Form

    Public metodo_descarga_youtube As String

    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog

    ''' <summary>
    ''' Builds a Streamlink command line, run through the bundled Python interpreter, to play the
    ''' stream. Header pairs appended to the URL after "|" become --http-header options, and the RAM
    ''' setting sizes the ring buffer. The quality name comes from Calidad_Actual_Livestreamer,
    ''' which ConfigurarCalidadLivestreamer sets. The process is handed to IniciarProcesoOutput in
    ''' "reproduccion" mode, and the Requisador_Livestreamer timer is then enabled.
    ''' </summary>
    Public Sub LanzarReproduccionLivestreamer(Titulo As String, URL As String)
        ' Any failing statement below is skipped, and execution continues with the next one
        ' instead of leaving the method.
        On Error Resume Next

        Dim URL_LS As String = URL
        ' ACTIVADO HLS HASTA NUEVO AVISO
        If URL_LS.Contains(".m3u8") And Not URL_LS.StartsWith("hls://") And Not URL_LS.StartsWith("hlsvariant://") And (URL_LS.StartsWith("http://") Or URL_LS.StartsWith("https://")) Then
            ' Si el link es un m3u8, y se está usando, y además es HTTP/HTTPS, suele ser así.
            URL_LS = "hls://" & URL_LS ' Usamos el background de streamlink.
        End If

        ' Livestreamer is a form-level Process shared by every launcher in this class, and each
        ' call replaces it with a new instance.
        Livestreamer = New Process()
        Livestreamer.StartInfo.UseShellExecute = True
        ' The relative path resolves against the current working directory, and the File.Exists
        ' check before launch uses the same relative path.
        Livestreamer.StartInfo.FileName = "Archivos/Python/Python.exe"

        ' Parámetros de gestión
        Livestreamer.StartInfo.Arguments &= Chr(34) & url_trabajo_app & "/Archivos/Streamlink/Streamlink.py" & Chr(34) & " --config " & Chr(34) & url_trabajo_app & "/Archivos/Streamlink/streamlinkrc" & Chr(34) & " --rtmp-rtmpdump " & Chr(34) & url_trabajo_app & "/Archivos/RTMPDump/rtmpdump.exe" & Chr(34) & " --ffmpeg-ffmpeg " & Chr(34) & url_trabajo_app & "/Archivos/FFmpeg/ffmpeg.exe" & Chr(34) & " "

        ' OBTENER HEADERS
        Dim parameters_includehost As String = ""
        ' Headers travel inside the URL as "|Name=Value" suffixes.
        Dim appended_parameters As String = URL

        ' These two fixed headers are always appended, so the Contains("|") test below is always
        ' true in this method.
        appended_parameters += "|Cache-Control=no-cache"
        appended_parameters += "|Accept-Encoding=null"

        If appended_parameters.Contains("|") Then
            appended_parameters = appended_parameters.Remove(0, appended_parameters.IndexOf("|"))
            Dim Parametros As String() = appended_parameters.Split({"|"}, StringSplitOptions.None)
            For Each Instance In Parametros ' BUCLE de parámetros
                If Not String.IsNullOrEmpty(Instance) Then
                    ' Each pair is passed verbatim in Streamlink's KEY=VALUE form.
                    parameters_includehost &= " --http-header " & Chr(34) & Instance & Chr(34)
                    ' Removing "|" & Instance leaves the bare address in URL_LS. For the two fixed
                    ' headers, which were never part of the URL, the Replace changes nothing.
                    URL = URL.Replace("|" & Instance, "")
                    URL_LS = URL_LS.Replace("|" & Instance, "")
                End If
            Next
            ' The accumulated header options are appended once, after the loop.
            Livestreamer.StartInfo.Arguments &= parameters_includehost & " "
        End If

        ' OBTENER URL LIMPIA
        URL_LS = Limpiar_Manejo_Interno_De_String(URL_LS)

        ' CORRECCIONES
        URL_LS = AdaptarURLLiveStreamer(URL_LS)

        ' The quoted URL is followed by the quality name, both as positional arguments after all
        ' options built so far.
        Livestreamer.StartInfo.Arguments &= Chr(34) & URL_LS & Chr(34) & " " & Calidad_Actual_Livestreamer

        ' The setting is either "1/X", meaning a fraction of physical memory, or a plain number of
        ' megabytes.
        Dim data_requerida_livestreamer_RAM_LIMIT = Leer_Settings("Archivos/Opciones.PELLAREL", "LIVESTREAMER_RAM_LIMIT")
        If data_requerida_livestreamer_RAM_LIMIT.StartsWith("1/") Then
            ' Tiene el formato 1/X
            Dim Divisor_RAM = data_requerida_livestreamer_RAM_LIMIT.Remove(0, 2)
            ' Bytes are converted to megabytes, stored as a string and implicitly converted back
            ' for the division. For example, 8 GiB gives "8192", and "1/4" then yields
            ' Math.Round(8192 / 4) = 2048.
            Dim RAM_Total_MB As String = My.Computer.Info.TotalPhysicalMemory / 1024 / 1024
            data_requerida_livestreamer_RAM_LIMIT = Math.Round(RAM_Total_MB / Divisor_RAM)
        Else
            ' Dado a que TIENE QUE SER UN NATURAL (paso el RoundString) tengo que comprobarlo.
            If Not IsNumeric(data_requerida_livestreamer_RAM_LIMIT) Then
                ' A non-numeric setting falls back to 100, which yields a ring buffer of 100M.
                data_requerida_livestreamer_RAM_LIMIT = "100"
            End If
        End If

        ' SOLUCIÓN URGENTE Y CHAPUZAS
        data_requerida_livestreamer_RAM_LIMIT = RedondearNumero(data_requerida_livestreamer_RAM_LIMIT)

        ' For example, a limit of 2048 produces " --ringbuffer-size 2048M".
        Livestreamer.StartInfo.Arguments += " --ringbuffer-size " & data_requerida_livestreamer_RAM_LIMIT & "M"
        Livestreamer.StartInfo.Arguments += " --retry-open 5 --hds-timeout 999999 --hls-timeout 999999 --http-stream-timeout 999999 --rtmp-timeout 999999 --stream-timeout 999999"
        Livestreamer.StartInfo.Arguments += " --http-timeout 40"
        ' Parámetros de calidad

        Dim HLSHDS_TTL = Leer_Settings("Archivos/Opciones.PELLAREL", "LIVESTREAMER_HLS_HDS_SEGMENTS_ATTEMPTS")
        ' Only "Baja", "Normal" and "Alta" are recognised, scaling segment timeouts to 5, 10 or 20
        ' seconds and attempts to 1, 3 or 6. Any other value adds no segment options, so the
        ' streamlinkrc config or Streamlink's defaults apply.
        If HLSHDS_TTL = "Baja" Then
            Livestreamer.StartInfo.Arguments += " --hls-segment-timeout 5 --hds-segment-timeout 5 --hls-segment-attempts 1 --hds-segment-attempts 1"
        End If
        If HLSHDS_TTL = "Normal" Then
            Livestreamer.StartInfo.Arguments += " --hls-segment-timeout 10 --hds-segment-timeout 10 --hls-segment-attempts 3 --hds-segment-attempts 3"
        End If
        If HLSHDS_TTL = "Alta" Then
            Livestreamer.StartInfo.Arguments += " --hls-segment-timeout 20 --hds-segment-timeout 20 --hls-segment-attempts 6 --hds-segment-attempts 6"
        End If

        ' The live-edge value sets how many segments back from the live end Streamlink starts: 99
        ' when the speed-up setting is "Habilitado", 1 otherwise.
        If Leer_Settings("Archivos/Opciones.PELLAREL", "LIVESTREAMER_HLS_HDS_SPEEDUP") = "Habilitado" Then
            Livestreamer.StartInfo.Arguments += " --hls-live-edge 99 --hds-live-edge 99" ' I know, 99.
        Else
            Livestreamer.StartInfo.Arguments += " --hls-live-edge 1 --hds-live-edge 1" ' En teoría era así
        End If
        Livestreamer.StartInfo.Arguments += " --hls-segment-threads 5 --hds-segment-threads 5 --stream-segment-threads 5"

        Livestreamer.StartInfo.Arguments += " --http-no-ssl-verify"
        Livestreamer.StartInfo.Arguments += " --no-version-check"
        ' Streamlink serves the stream over its own HTTP server instead of launching a player
        ' itself.
        Livestreamer.StartInfo.Arguments += " --player-external-http"

        ' Parámetros del PROPIO vídeo
        If IO.File.Exists(Livestreamer.StartInfo.FileName) Then
            ' Extra command-line options stored in the tag of the last clicked list item go last,
            ' after every built-in option.
            Livestreamer.StartInfo.Arguments += " " & Leer_TAG_Item(ultimo_item_lista_clickeado.tag, "PARAMETROS_CMD")
            IniciarProcesoOutput(Livestreamer, "reproduccion")
            ' Invoke runs TimerEnable on the form's UI thread, because these launchers call UI
            ' members through Invoke.
            Invoke(New dlgTimerEnable(AddressOf TimerEnable), Requisador_Livestreamer, True)
        Else
            MsgBox_Custom.AbrirMsgBox("Error", "Streamlink no encontrado.", Me)
        End If
    End Sub

    Function Limpiar_Manejo_Interno_De_String(URL As String, Optional ByVal ELIMINAR_PARAMETROS_LS As Boolean = False)
        Dim URL_FINAL As String = URL

        ' PLAYER 
        URL_FINAL = URL_FINAL.Replace("DOWNLOAD_DIRECT://", "")
        URL_FINAL = URL_FINAL.Replace("YTDL_DOWNLOAD://", "")
        URL_FINAL = URL_FINAL.Replace("LS_DOWNLOAD://", "")
        URL_FINAL = URL_FINAL.Replace("PLAYER://", "")

        ' The youtube-dl launcher passes True, since it needs a plain URL without Streamlink
        ' prefixes.
        If ELIMINAR_PARAMETROS_LS Then
            ' Para el PLAYER TAMPOCO QUEREMOS
            URL_FINAL = URL_FINAL.Replace("hds://", "")
            URL_FINAL = URL_FINAL.Replace("akamaihd://", "")
            URL_FINAL = URL_FINAL.Replace("hls://", "")
            URL_FINAL = URL_FINAL.Replace("hlsvariant://", "")
            URL_FINAL = URL_FINAL.Replace("httpstream://", "")
        End If
        Return URL_FINAL
    End Function

    ''' <summary>
    ''' Asks for a destination file, then runs the bundled youtube-dl hidden with subtitles, the
    ''' bundled FFmpeg and the format in Calidad_Actual_YouTubeDL. Header suffixes on the URL become
    ''' --add-header options, and the process starts in "descarga" mode.
    ''' </summary>
    Public Sub LanzarDescargaYouTubeDL(Titulo As String, URL As String)
        Dim URL_LS As String = URL

        SaveFileDialog1.Title = "¿Donde lo quieres guardar?"
        SaveFileDialog1.FileName = CleanInput(Titulo)
        SaveFileDialog1.Filter = "Video | *.*"

        ' The lambda runs ShowDialog on the UI thread, and Invoke returns its DialogResult boxed
        ' as Object.
        Dim result1 = Invoke(Function() SaveFileDialog1.ShowDialog(Me))
        If result1 = DialogResult.OK Then
            ruta_guardado_actual = SaveFileDialog1.FileName
            ' The extension is dropped because the -o template appends ".%(ext)s". For example,
            ' "C:\v\clip.mp4" becomes "C:\v\clip", and youtube-dl picks the real extension.
            ruta_guardado_actual = IO.Path.Combine(IO.Path.GetDirectoryName(ruta_guardado_actual), IO.Path.GetFileNameWithoutExtension(ruta_guardado_actual))
        Else
            ' On cancel, the loading flag is cleared and the status strip is hidden before
            ' leaving, so no process is created.
            reproductor_esta_cargando = False
            toolstrip3.Visible = False
            Exit Sub
        End If

        Livestreamer = New Process()
        Livestreamer.StartInfo.UseShellExecute = True
        Livestreamer.StartInfo.FileName = "Archivos/MPV/youtube-dl.exe"

        ' Posible solución para PERMISSIONDENIED/problema persistente específico del output.
        If IO.File.Exists(ruta_guardado_actual) Then
            Try
                IO.File.Delete(ruta_guardado_actual)
            Catch
                ' If deletion fails, the ToolStripLabel5 left-click handler is called directly,
                ' the strip is hidden and an error is shown, then the method returns without
                ' launching.
                ToolStripLabel5_MouseUp(Nothing, New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
                toolstrip3.Visible = False
                MsgBox_Custom.AbrirMsgBox("Error", "No se puede escribir en este archivo.", Me)
                Exit Sub
            End Try
        End If

        ' INDICAR HEADERS
        Dim parameters_includehost As String = ""
        Dim appended_parameters As String = URL
        ' No fixed headers are added here, so this block only runs when the URL itself contains
        ' "|".
        If appended_parameters.Contains("|") Then
            appended_parameters = appended_parameters.Remove(0, appended_parameters.IndexOf("|"))
            Dim Parametros As String() = appended_parameters.Split({"|"}, StringSplitOptions.None)
            For Each Instance In Parametros ' BUCLE de parámetros
                If Not String.IsNullOrEmpty(Instance) Then
                    ' The header is removed from URL before Instance is rewritten, while it still
                    ' matches the original text.
                    URL = URL.Replace("|" & Instance, "")
                    Instance = Replace(Instance, "=", ":", 1, 1)
                    parameters_includehost &= " --add-header " & Chr(34) & Instance & Chr(34)
                End If
            Next
        End If

        ' OBTENER URL LIMPIA
        URL_LS = URL

        ' PLAYER
        URL_LS = Limpiar_Manejo_Interno_De_String(URL_LS, True)

        ' Arguments are assigned here rather than appended. Regex.Unescape interprets backslash
        ' escape sequences inside the header options before they reach the command line.
        Livestreamer.StartInfo.Arguments = Chr(34) & URL_LS & Chr(34) & System.Text.RegularExpressions.Regex.Unescape(parameters_includehost) & " --all-subs --sub-format srt --ffmpeg-location " & Chr(34) & url_trabajo_app & "/Archivos/FFmpeg/ffmpeg.exe" & Chr(34) & " --hls-use-mpegts --no-part --no-cache-dir -f " & Calidad_Actual_YouTubeDL & " -o " & Chr(34) & ruta_guardado_actual & Chr(34) & ".%(ext)s"

        Livestreamer.StartInfo.WindowStyle = ProcessWindowStyle.Hidden

        If IO.File.Exists(Livestreamer.StartInfo.FileName) Then
            Livestreamer.StartInfo.Arguments &= " " & Leer_TAG_Item(ultimo_item_lista_clickeado.tag, "PARAMETROS_CMD")
            IniciarProcesoOutput(Livestreamer, "descarga")
            ' The download mode is recorded after the process has been handed to
            ' IniciarProcesoOutput and before the polling timer is enabled.
            metodo_descarga_youtube = "video"
            Invoke(New dlgTimerEnable(AddressOf TimerEnable), Requisador_Descarga_YouTube, True)
        Else
            MsgBox_Custom.AbrirMsgBox("Error", "YouTube-DL no encontrado.", Me)
        End If
    End Sub

    ''' <summary>
    ''' Same Streamlink setup as playback, but it writes to a file chosen by the user with -f -o and
    ''' runs hidden. It enables Requisador_Descarga_LiveStreamer instead of the playback timer.
    ''' </summary>
    Public Sub LanzarDescargaLivestreamer(Titulo As String, URL As String)
        Dim URL_LS As String = URL
        ' ACTIVADO HLS HASTA NUEVO AVISO
        If URL_LS.Contains(".m3u8") And Not URL_LS.StartsWith("hls://") And Not URL_LS.StartsWith("hlsvariant://") And (URL_LS.StartsWith("http://") Or URL_LS.StartsWith("https://")) Then
            ' Si el link es un m3u8, y se está usando, y además es HTTP/HTTPS, suele ser así.
            URL_LS = "hls://" & URL_LS ' Usamos el background de streamlink.
        End If

        SaveFileDialog1.Title = "¿Donde lo quieres guardar?"
        SaveFileDialog1.FileName = CleanInput(Titulo)
        SaveFileDialog1.Filter = "Indefinido | *.*"
        If URL_LS.StartsWith("hls") Then
            SaveFileDialog1.Filter = "Video TS | *.ts"
        End If
        ' Any link that did not get the TS filter falls back to MP4, so the dialog always offers
        ' one of those two.
        If SaveFileDialog1.Filter = "Indefinido | *.*" Then
            SaveFileDialog1.Filter = "Video MP4 | *.mp4"
        End If

        Dim result1 = Invoke(Function() SaveFileDialog1.ShowDialog(Me))
        If result1 = DialogResult.OK Then
            ' The path is kept with its extension, unlike in the youtube-dl launcher, because
            ' Streamlink writes exactly this file.
            ruta_guardado_actual = SaveFileDialog1.FileName
        Else
            reproductor_esta_cargando = False
            toolstrip3.Visible = False
            Exit Sub
        End If

        Livestreamer = New Process()
        Livestreamer.StartInfo.UseShellExecute = True
        Livestreamer.StartInfo.FileName = "Archivos/Python/Python.exe"

        ' Parámetros de gestión
        Livestreamer.StartInfo.Arguments &= Chr(34) & url_trabajo_app & "/Archivos/Streamlink/Streamlink.py" & Chr(34) & " --config " & Chr(34) & url_trabajo_app & "/Archivos/Streamlink/streamlinkrc" & Chr(34) & " --rtmp-rtmpdump " & Chr(34) & url_trabajo_app & "/Archivos/RTMPDump/rtmpdump.exe" & Chr(34) & " --ffmpeg-ffmpeg " & Chr(34) & url_trabajo_app & "/Archivos/FFmpeg/ffmpeg.exe" & Chr(34) & " "

        ' OBTENER HEADERS
        Dim parameters_includehost As String = ""
        Dim appended_parameters As String = URL

        appended_parameters += "|Cache-Control=no-cache"
        appended_parameters += "|Accept-Encoding=null"

        If appended_parameters.Contains("|") Then
            appended_parameters = appended_parameters.Remove(0, appended_parameters.IndexOf("|"))
            Dim Parametros As String() = appended_parameters.Split({"|"}, StringSplitOptions.None)
            For Each Instance In Parametros ' BUCLE de parámetros
                If Not String.IsNullOrEmpty(Instance) Then
                    parameters_includehost &= " --http-header " & Chr(34) & Instance & Chr(34)
                    URL = URL.Replace("|" & Instance, "")
                    URL_LS = URL_LS.Replace("|" & Instance, "")
                End If
            Next
            Livestreamer.StartInfo.Arguments &= parameters_includehost & " "
        End If

        ' OBTENER URL LIMPIA
        URL_LS = Limpiar_Manejo_Interno_De_String(URL_LS)

        ' CORRECCIONES
        URL_LS = AdaptarURLLiveStreamer(URL_LS)

        ' -f lets Streamlink overwrite an existing output, and -o names the destination file.
        Livestreamer.StartInfo.Arguments &= " -f -o " & Chr(34) & ruta_guardado_actual & Chr(34) & " "
        Livestreamer.StartInfo.Arguments &= Chr(34) & URL_LS & Chr(34) & " " & Calidad_Actual_Livestreamer

        ' Posible solución para PERMISSIONDENIED/INSIDEOUTPUT
        If IO.File.Exists(ruta_guardado_actual) Then
            Try
                IO.File.Delete(ruta_guardado_actual)
            Catch
                ToolStripLabel5_MouseUp(Nothing, New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
                toolstrip3.Visible = False
                MsgBox_Custom.AbrirMsgBox("Error", "No se puede escribir en este archivo.", Me)
                Exit Sub
            End Try
        End If

        Livestreamer.StartInfo.Arguments &= " --no-version-check"
        Livestreamer.StartInfo.Arguments &= " --retry-open 5 --hds-timeout 999999 --hls-timeout 999999 --http-stream-timeout 999999 --rtmp-timeout 999999 --stream-timeout 999999"
        Livestreamer.StartInfo.Arguments &= " --http-timeout 40"

        Dim HLSHDS_TTL = Leer_Settings("Archivos/Opciones.PELLAREL", "LIVESTREAMER_HLS_HDS_SEGMENTS_ATTEMPTS")
        If HLSHDS_TTL = "Baja" Then
            Livestreamer.StartInfo.Arguments += " --hls-segment-timeout 5 --hds-segment-timeout 5 --hls-segment-attempts 1 --hds-segment-attempts 1"
        End If
        If HLSHDS_TTL = "Normal" Then
            Livestreamer.StartInfo.Arguments += " --hls-segment-timeout 10 --hds-segment-timeout 10 --hls-segment-attempts 3 --hds-segment-attempts 3"
        End If
        If HLSHDS_TTL = "Alta" Then
            Livestreamer.StartInfo.Arguments += " --hls-segment-timeout 20 --hds-segment-timeout 20 --hls-segment-attempts 6 --hds-segment-attempts 6"
        End If

        If Leer_Settings("Archivos/Opciones.PELLAREL", "LIVESTREAMER_HLS_HDS_SPEEDUP") = "Habilitado" Then
            Livestreamer.StartInfo.Arguments += " --hls-live-edge 99 --hds-live-edge 99" ' I know, 99.
        Else
            Livestreamer.StartInfo.Arguments += " --hls-live-edge 1 --hds-live-edge 1" ' En teoría era así
        End If
        Livestreamer.StartInfo.Arguments += " --hls-segment-threads 5 --hds-segment-threads 5 --stream-segment-threads 5"

        Livestreamer.StartInfo.Arguments += " --http-no-ssl-verify"

        ' The download window is hidden, while the playback launcher leaves the window style at
        ' its default.
        Livestreamer.StartInfo.WindowStyle = ProcessWindowStyle.Hidden

        If IO.File.Exists(Livestreamer.StartInfo.FileName) Then
            Livestreamer.StartInfo.Arguments &= " " & Leer_TAG_Item(ultimo_item_lista_clickeado.tag, "PARAMETROS_CMD")
            IniciarProcesoOutput(Livestreamer, "descarga")
            Invoke(New dlgTimerEnable(AddressOf TimerEnable), Requisador_Descarga_LiveStreamer, True)
        Else
            MsgBox_Custom.AbrirMsgBox("Error", "Streamlink no encontrado.", Me)
        End If
    End Sub

    ''' <summary>
    ''' Sets Calidad_Actual_Livestreamer. The two fixed choices return "" without running
    ''' Streamlink. Otherwise Streamlink runs synchronously without a quality argument, so it prints
    ''' the available streams. The result is "OK" when a quality is set, Nothing when the user
    ''' cancels (after Cancelar_Tarea_THREADSAFE), or "ERROR" when Python is missing.
    ''' </summary>
    Public Function ConfigurarCalidadLivestreamer(URL As String, CALIDAD_ESPERADA As String)
        On Error Resume Next
        toolstriplabel5.Text = "Analizando datos externos (Streamlink)"

        If CALIDAD_ESPERADA = "La mas alta" Then
            Calidad_Actual_Livestreamer = "best"
            Return ""
        End If
        If CALIDAD_ESPERADA = "La mas baja" Then
            Calidad_Actual_Livestreamer = "worst"
            Return ""
        End If

        Dim URL_LS As String = URL
        ' ACTIVADO HLS HASTA NUEVO AVISO
        If URL_LS.Contains(".m3u8") And Not URL_LS.StartsWith("hls://") And Not URL_LS.StartsWith("hlsvariant://") And (URL_LS.StartsWith("http://") Or URL_LS.StartsWith("https://")) Then
            ' Si el link es un m3u8, y se está usando, y además es HTTP/HTTPS, suele ser así.
            URL_LS = "hls://" & URL_LS ' Usamos el background de streamlink.
        End If

        Livestreamer = New Process()
        Livestreamer.StartInfo.CreateNoWindow = True
        Livestreamer.EnableRaisingEvents = True
        ' Shell execution must be off for RedirectStandardOutput to take effect.
        Livestreamer.StartInfo.UseShellExecute = False
        Livestreamer.StartInfo.RedirectStandardOutput = True

        Livestreamer.StartInfo.FileName = "Archivos/Python/Python.exe"

        ' Parámetros de gestión
        Livestreamer.StartInfo.Arguments &= Chr(34) & url_trabajo_app & "/Archivos/Streamlink/Streamlink.py" & Chr(34) & " --config " & Chr(34) & url_trabajo_app & "/Archivos/Streamlink/streamlinkrc" & Chr(34) & " --rtmp-rtmpdump " & Chr(34) & url_trabajo_app & "/Archivos/RTMPDump/rtmpdump.exe" & Chr(34) & " --ffmpeg-ffmpeg " & Chr(34) & url_trabajo_app & "/Archivos/FFmpeg/ffmpeg.exe" & Chr(34) & " "

        ' OBTENER HEADERS
        Dim parameters_includehost As String = ""
        Dim appended_parameters As String = URL

        appended_parameters += "|Cache-Control=no-cache"
        appended_parameters += "|Accept-Encoding=null"

        If appended_parameters.Contains("|") Then
            appended_parameters = appended_parameters.Remove(0, appended_parameters.IndexOf("|"))
            Dim Parametros As String() = appended_parameters.Split({"|"}, StringSplitOptions.None)
            For Each Instance In Parametros ' BUCLE de parámetros
                If Not String.IsNullOrEmpty(Instance) Then
                    parameters_includehost &= " --http-header " & Chr(34) & Instance & Chr(34)
                    URL = URL.Replace("|" & Instance, "")
                    URL_LS = URL_LS.Replace("|" & Instance, "")
                End If
            Next
            Livestreamer.StartInfo.Arguments &= parameters_includehost & " "
        End If

        ' OBTENER URL LIMPIA
        URL_LS = Limpiar_Manejo_Interno_De_String(URL_LS)

        ' CORRECCIONES
        URL_LS = AdaptarURLLiveStreamer(URL_LS)


        ' No quality name follows the URL, so Streamlink only lists the streams and exits.
        Livestreamer.StartInfo.Arguments &= Chr(34) & URL_LS & Chr(34) & " "

        Livestreamer.StartInfo.Arguments &= " --http-no-ssl-verify"

        Livestreamer.StartInfo.Arguments &= " --no-version-check"

        If IO.File.Exists(Livestreamer.StartInfo.FileName) Then
            Livestreamer.Start()
            ' Reading all output before WaitForExit keeps the child from blocking on a full output
            ' pipe.
            Dim Data_Leida As String = Livestreamer.StandardOutput.ReadToEnd()
            Livestreamer.WaitForExit()

            Dim Opciones_Disponibles = ""

            If Data_Leida.Contains("Available streams:") Then ' Significa lista de opciones incluír app
                ' The offset 19 is the 18 characters of "Available streams:" plus the following
                ' space. For example, "Available streams: 360p, 720p (best)" leaves "360p, 720p
                ' (best)".
                Data_Leida = Data_Leida.Remove(0, Data_Leida.IndexOf("Available streams:") + 19)
                ' When one stream is labelled both best and worst, the remaining text is used
                ' as-is, without splitting.
                If Data_Leida.Contains("(best, worst)") Or Data_Leida.Contains("(worst, best)") Then ' Esta es LA BUENA 
                    Opciones_Disponibles = Data_Leida
                Else
                    ' Each comma-separated part goes through ReemplazarEspaciosMultiplesPorSimples
                    ' and ends with vbCrLf. For example, "360p, 720p (best)" gives one line for
                    ' each stream.
                    For Each Parte_Opcion In Data_Leida.Split({","}, StringSplitOptions.None)
                        Parte_Opcion = ReemplazarEspaciosMultiplesPorSimples(Parte_Opcion, True)
                        Opciones_Disponibles &= Parte_Opcion & vbCrLf
                    Next
                End If
            End If

            ' When no stream list was found, the method falls back to "best" and reports "OK".
            If String.IsNullOrWhiteSpace(Opciones_Disponibles) Then
                Calidad_Actual_Livestreamer = "best"
                Return "OK"
            Else

                Dim Opcion_Final = "best"
                ' With "Preguntar (flexible)" and at most one line break (a single option), that
                ' option is taken without asking. Every other case opens the input box listing the
                ' options.
                If CALIDAD_ESPERADA = "Preguntar (flexible)" And countString(Opciones_Disponibles, vbCrLf) <= 1 Then
                    Opcion_Final = Opciones_Disponibles.Replace(vbCrLf, "")
                Else
                    Opcion_Final = MenuAccionesSimples.AbrirInputBox("¿Que calidad prefieres?", Opciones_Disponibles, Nothing, Me)
                End If

                ' Whenever there is at most one line break and a non-empty choice, the choice
                ' becomes "best", overriding the value picked just above.
                If countString(Opciones_Disponibles, vbCrLf) <= 1 And Not String.IsNullOrEmpty(Opcion_Final) Then
                    Opcion_Final = "best"
                End If


                ' An empty choice, such as a cancelled input box, cancels the task and returns
                ' Nothing.
                If String.IsNullOrEmpty(Opcion_Final) Then
                    Cancelar_Tarea_THREADSAFE()
                    Return Nothing
                End If

                ' Spaces are removed before cutting at "(", so "720p (best)" becomes "720p(best)"
                ' and then "720p", with no trailing space.
                If Opcion_Final.Contains("(") Then
                    Opcion_Final = Opcion_Final.Replace(" ", "")
                    Opcion_Final = Opcion_Final.Remove(Opcion_Final.IndexOf("("))
                End If

                Calidad_Actual_Livestreamer = Opcion_Final
                Return "OK"
            End If
        Else
            MsgBox_Custom.AbrirMsgBox("Error", "Streamlink no encontrado.", Me)
            Return "ERROR"
        End If
    End Function

    Public Function countString(inputString As String, stringToBeSearchedInsideTheInputString As String) As Integer
        ' The search string is used as a regex pattern, so the number of parts minus one equals
        ' the match count. For example, "a\r\nb\r\n" splits into three parts, giving 2.
        Return Regex.Split(inputString, stringToBeSearchedInsideTheInputString).Length - 1
    End Function

    ''' <summary>
    ''' Mid$ is 1-based and the loop stops at the first character IsNumeric accepts. An empty string
    ''' never enters the loop and returns False.
    ''' </summary>
    Function HasNumber(ByVal strData As String) As Boolean
        Dim i As Integer
        Dim bFound As Boolean = False
        For i = 1 To Len(strData)
            If IsNumeric(Mid$(strData, i, 1)) Then
                bFound = True
                Exit For
            End If
        Next
        Return bFound
    End Function

    ''' <summary>
    ''' Concatenates every digit run in order, so "a12b3" gives "123" and then 123. With no digits,
    ''' Convert.ToInt32 receives an empty string and throws FormatException, and a digit string
    ''' beyond Int32 range throws OverflowException.
    ''' </summary>
    Private Shared Function Num(value As String) As Int32
        ' Validate.
        Dim result As String = String.Empty

        ' Loop through matches.
        For Each m As Match In Regex.Matches(value, "\d+")
            result += m.ToString
        Next
        ' Convert.
        Return Convert.ToInt32(result)
    End Function
End Class
