Imports System.Reflection
Imports BriteNor

''' <summary>
''' Downloads from the item's menu, their rows in the downloads window, the progress and error
''' lines they rest on, and cancelling a running task from the status bar.
''' </summary>
Public Class DescargasTests

    <Fact>
    Public Sub Descargar_GuardaElVideoDondeSePide_YSuAvanceLlegaALaVentanaDeDescargas()
        Dim ventana = Medios.Arrancar(Medios.Carpeta("Canal uno", Medios.Url("video.mp4")))
        Dim destino = Path.Combine(Programa.CarpetaNueva(), "salida")
        Programa.Respuestas.Enqueue("Descargar")
        Medios.Rutas.Enqueue(destino)

        Programa.Clic(ventana, "Canal uno", MouseButtons.Right)
        ' The final progress line is "100.0% of 1.00MiB at …". Its hecho of 1 is formatted as
        ' "100.0". The row keeps only the text before " at ", as the later 45.3% case also shows.
        Programa.Esperar(Function() Medios.Fila(destino & ".mp4")(1) = "100.0% of 1.00MiB")
        Programa.EsperarLibre(ventana)

        Assert.Equal({"salida.mp4", "100.0% of 1.00MiB", destino & ".mp4"}, Medios.Fila(destino & ".mp4"))
        Assert.Equal(Medios.Video, File.ReadAllBytes(destino & ".mp4"))
    End Sub

    <Fact>
    Public Sub DescargarConStreamlink_GuardaLaCalidadElegida_YSuAvanceLlegaALaVentanaDeDescargas()
        Dim ventana = Medios.Arrancar(Medios.Carpeta("Canal HLS", Medios.Url("live/master.m3u8")))
        Dim destino = Path.Combine(Programa.CarpetaNueva(), "canal.ts")
        Programa.Respuestas.Enqueue("Descargar con Streamlink")
        Programa.Respuestas.Enqueue("720p (best)")
        Medios.Rutas.Enqueue(destino)

        Programa.Clic(ventana, "Canal HLS", MouseButtons.Right)
        Programa.Esperar(Function() Medios.Fila("master.m3u8")(1) <> "")
        Programa.EsperarLibre(ventana)

        Assert.Contains(" ""hls://" & Medios.Url("live/master.m3u8") & """ 720p ", CType(Programa.Campo(ventana, "Livestreamer"), Process).StartInfo.Arguments)
        ' Streamlink's "Written … (Ns @ …)" line fills this column with its time only. A copy
        ' under a minute gives, for example, "4s"; 65 seconds gives "1m05s".
        Assert.Matches("^\d+s$", Medios.Fila("master.m3u8")(1))
        Assert.Equal(300000, New FileInfo(destino).Length)
    End Sub

    <Fact>
    Public Sub DescargarUnTorrent_LoGuardaEnLaCarpetaElegida_YSuAvanceLlegaALaVentanaDeDescargas()
        Dim torrent = Medios.Torrent()
        Dim ventana = Medios.Arrancar(Medios.Carpeta("Torrent", torrent))
        Dim destino = Programa.CarpetaNueva()
        Programa.Respuestas.Enqueue("Descargar")
        Medios.Rutas.Enqueue(destino)

        Programa.Clic(ventana, "Torrent", MouseButtons.Right)
        ' For a torrent the column holds only the size taken from Peerflix's bold "downloaded"
        ' value. The saved path comes instead from its FULL_PATH_PELLAREL_OUTPUT line, which here
        ' is the chosen folder plus video.mp4.
        Programa.Esperar(Function() Medios.Fila("video.torrent")(1) = "1.00MiB")

        Assert.Equal(Path.Combine(destino, "video.mp4"), ventana.ruta_guardado_actual)
        Assert.Equal(Medios.Video, File.ReadAllBytes(Path.Combine(destino, "video.mp4")))
        ' Peerflix runs until it is interrupted, so the test stops it itself.
        Medios.Terminar(ventana, CType(Programa.Campo(ventana, "Livestreamer"), Process))
    End Sub

    <Fact>
    Public Sub LasLineasDeAvance_DeCadaProgramaLlenanSuFila()
        Dim ventana = Medios.Arrancar(Medios.Carpeta())
        Medios.Item(ventana, "Canal", Medios.Url("live/canal.m3u8"))
        Dim youtubeDL = Medios.Dormido("Archivos/MPV/youtube-dl.exe", "")
        Dim streamlink = Medios.Dormido("Archivos/Python/Python.exe", "Streamlink.py")
        Dim peerflix = Medios.Dormido("Archivos/NodeJS/node.exe", "app.js")
        Dim escape = ChrW(27)

        For Each linea In {"[download] Destination: /v/video.mp4", "[download]  45.3% of 10.00MiB at  1.00MiB/s ETA 00:05"}
            ventana.ProcessOutputHandler_Descarga(youtubeDL, Medios.Linea(linea))
        Next
        ' The row is read now, before the ffmpeg lines below overwrite the same row keyed by this
        ' process's Id.
        Dim porcentaje = Medios.Fila(youtubeDL.Id.ToString())
        ' An ffmpeg "frame=" line puts its time= value in the progress column. The "Merging
        ' formats into" line replaces both the name and the path with the merged file.
        For Each linea In {"frame=  100 fps=25 size=    1024kB time=00:00:04.00 bitrate=2097.2kbits/s", "[ffmpeg] Merging formats into ""/v/final.mkv"""}
            ventana.ProcessOutputHandler_Descarga(youtubeDL, Medios.Linea(linea))
        Next
        ventana.ProcessOutputHandler_Descarga(streamlink, Medios.Linea("[download][canal.ts] Written 1.20 MB (1m05s @ 18.90 KB/s)"))
        ventana.ProcessOutputHandler_Descarga(peerflix, Medios.Linea("FULL_PATH_PELLAREL_OUTPUT:///v/peli.mp4"))
        ' The terminal colour codes must be removed: the row expects plain "12.50MiB", with
        ' "(30%)" dropped.
        ventana.ProcessOutputHandler_Descarga(peerflix, Medios.Linea(escape & "[33minfo" & escape & "[39m " & escape & "[32mdownloaded" & escape & "[39m " & escape & "[1m12.50MiB" & escape & "[22m (30%) " & escape & "[32mand uploaded " & escape & "[39m"))

        Assert.Equal({"video.mp4", "45.3% of 10.00MiB", "/v/video.mp4"}, porcentaje)
        Assert.Equal({"final.mkv", "00:00:04.00", "/v/final.mkv"}, Medios.Fila(youtubeDL.Id.ToString()))
        ' The name column shows the item's address (canal.m3u8), not the output file canal.ts. The
        ' path column stays empty for Streamlink.
        Assert.Equal({"canal.m3u8", "1m05s", ""}, Medios.Fila(streamlink.Id.ToString()))
        Assert.Equal({"canal.m3u8", "12.50MiB", ""}, Medios.Fila(peerflix.Id.ToString()))
        ' Peerflix's path line goes to ruta_guardado_actual instead of the row's path column.
        Assert.Equal("/v/peli.mp4", ventana.ruta_guardado_actual)
        ' Only the youtube-dl and Streamlink processes are listed, each as its Id followed by ":".
        ' The Peerflix process is not listed.
        Assert.Equal({youtubeDL.Id & ":", streamlink.Id & ":"}, CType(Programa.Campo(ventana, "Lista_Procesos_Reproduccion"), List(Of String)))
        Medios.Terminar(ventana, youtubeDL, streamlink, peerflix)
    End Sub

    <Fact>
    Public Sub UnaDescargaYaTerminada_SeCortaYSeAvisa()
        Dim ventana = Medios.Arrancar(Medios.Carpeta())
        Medios.Item(ventana, "Canal", Medios.Url("video.mp4"))
        Dim youtubeDL = Medios.Dormido("Archivos/MPV/youtube-dl.exe", "")

        ' Once youtube-dl reports that the file already exists, the handler must end that process
        ' and show the item's name with the notice.
        ventana.ProcessOutputHandler_Descarga(youtubeDL, Medios.Linea("[download] /v/video.mp4 has already been downloaded"))

        Assert.True(youtubeDL.WaitForExit(5000))
        Assert.Equal("Canal: La descarga solicitada ya estaba finalizada.", Programa.Dialogos.Single())
    End Sub

    <Fact>
    Public Sub UnClicEnLaBarraDeEstado_InterrumpeLaDescargaEnCurso()
        Dim ventana = Medios.Arrancar(Medios.Carpeta("Canal vivo", Medios.Url("live/vivo.m3u8")))
        Programa.Respuestas.Enqueue("Descargar con Streamlink")
        Medios.Rutas.Enqueue(Path.Combine(Programa.CarpetaNueva(), "vivo.ts"))

        Programa.Clic(ventana, "Canal vivo", MouseButtons.Right)
        ' The status label reads "Cargando Streamlink" while Streamlink runs, and a click on it is
        ' what interrupts the task.
        Programa.Esperar(Function() ventana.toolstriplabel5.Text = "Cargando Streamlink")
        Programa.Esperar(Function() Medios.Fila("vivo.m3u8")(1) <> "")
        ' GetProcessById throws ArgumentException if the process has already exited, so the stream
        ' must still be running at this point.
        Dim streamlink = Process.GetProcessById(CType(Programa.Campo(ventana, "Livestreamer"), Process).Id)
        ' OnMouseUp is protected on Control, so reflection is used to raise the label's MouseUp
        ' directly as a left click at (0, 0).
        GetType(Control).GetMethod("OnMouseUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ventana.toolstriplabel5, {New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)})

        ' Streamlink gets ten seconds to exit after the click.
        Assert.True(streamlink.WaitForExit(10000))
        Programa.EsperarLibre(ventana)
    End Sub

End Class
