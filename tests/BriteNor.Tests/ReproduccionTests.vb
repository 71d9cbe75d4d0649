Imports BriteNor

''' <summary>
''' Playing an item: the player's command line, the way through Streamlink, torrents through
''' Peerflix, the qualities offered, and what is reported when the player fails.
''' </summary>
Public Class ReproduccionTests

    <Fact>
    Public Sub UnClicEnUnVideo_AbreElReproductorConElVideoYSuTitulo()
        Dim ventana = Medios.Arrancar(Medios.Carpeta("Canal uno", Medios.Url("video.mp4")))

        Programa.Clic(ventana, "Canal uno")

        Dim reproductor = Medios.Reproductor(ventana)
        Assert.False(reproductor.HasExited)
        Assert.Contains(" --title=""MPV - Canal uno"" ", reproductor.StartInfo.Arguments)
        Assert.EndsWith(" """ & Medios.Url("video.mp4") & """ ", reproductor.StartInfo.Arguments)
        Medios.Terminar(ventana, reproductor)
    End Sub

    <Fact>
    Public Sub UnReproductorQueTerminaEnseguida_DaErrorDeReproduccion_YSinReproductorNoSeEncuentra()
        Dim carpeta = Medios.Carpeta("Canal uno", Medios.Url("video.mp4"))
        Dim ventana = Medios.Arrancar(carpeta)
        ' A program that ends at once stands as the player.
        File.Copy(Path.Combine(carpeta, "Archivos/PELLAREL_CONSOLE_KILLER.exe"), Path.Combine(carpeta, "Archivos/MPV/mpv.exe"), True)

        ' A player that ends at once must give the playback-error dialog. Once mpv.exe is deleted,
        ' the same click must give the not-found dialog. The second click waits until the first
        ' dialog is counted and EsperarLibre has returned, so the two messages cannot overlap.
        Programa.Clic(ventana, "Canal uno")
        Programa.Esperar(Function() Programa.Dialogos.Count = 1)
        Programa.EsperarLibre(ventana)
        ' With the executable gone, the second click meets the missing-player case rather than the
        ' early-exit case.
        File.Delete(Path.Combine(carpeta, "Archivos/MPV/mpv.exe"))
        Programa.Clic(ventana, "Canal uno")
        Programa.Esperar(Function() Programa.Dialogos.Count = 2)

        ' Assert.Equal compares the arrays in order, so the early-exit message must be recorded
        ' before the not-found one.
        Assert.Equal({"Error: Error de reproduccion." & vbCrLf & "Es posible que el enlace tenga un problema.", "Error: Reproductor no encontrado."}, Programa.Dialogos)
    End Sub

    <Fact>
    Public Sub ElReproductor_RecibeLasCabecerasTrasLaBarra_ElSubtitulo_YLosParametrosDelItem()
        Dim carpeta = Medios.Carpeta()
        Dim ventana = Medios.Arrancar(carpeta)
        ' The player again ends at once, so nothing is left running, and the one dialog awaited at
        ' the end is the playback error that follows.
        File.Copy(Path.Combine(carpeta, "Archivos/PELLAREL_CONSOLE_KILLER.exe"), Path.Combine(carpeta, "Archivos/MPV/mpv.exe"), True)
        Dim item = Medios.Item(ventana, "Canal", "http://origen/canal")
        ' Options stored under the item's PARAMETROS_CMD tag come last on the player's command
        ' line, after the subtitle.
        ventana.Agregar_TAG_Item(item.Tag, "PARAMETROS_CMD", "--mute=yes")

        ventana.LanzarReproductor("Canal", Medios.Url("video.mp4") & "[SUBTITULO=/subs/canal.srt]|Referer=http://origen/|User-Agent=Prueba", False, True, True)

        ' The expected order is headers, cache options, the other options, --demuxer-thread, the
        ' quoted URL, the subtitle, then the item's own options.
        Dim argumentos = CType(Programa.Campo(ventana, "MPV_Player"), Process).StartInfo.Arguments
        Assert.StartsWith(" --http-header-fields=""Sender: BriteNor"",""Referer: http://origen/"",""User-Agent: Prueba"" --cache-secs=300 ", argumentos)
        Assert.EndsWith(" --demuxer-thread=yes """ & Medios.Url("video.mp4") & """ --sub-file=""/subs/canal.srt"" --mute=yes", argumentos)
        Programa.Esperar(Function() Programa.Dialogos.Count = 1)
    End Sub

    <Fact>
    Public Sub LosArgumentosDeMPV_SiguenLasOpciones()
        Dim ventana = Programa.Arrancar(Programa.CarpetaInstalada())

        ' The title passed in holds single and double quotes, and the default output shows it
        ' without either ("MPV - El canal uno").
        Dim porDefecto As String = ventana.ConfigurarArgumentosMPV("", "El 'canal' ""uno""", False, True, True, False)
        For Each opcion In {"MPV_CACHE_HANDLE=Personalizado", "LIVESTREAMER_RAM_LIMIT=512", "MPV_FORCE_RECON=Habilitado", "MPV_SAFE_MODE=Habilitado",
                            "MPV_ESTADO_INICIAL=Pantalla completa", "MPV_ALWAYSONTOP=Habilitado", "MPV_TASKBARPROGRESS=Deshabilitado", "MPV_TITLEBAR=Oculta",
                            "MPV_ASPECT_RATIO=4:3", "MPV_METODO_RECORTE=Pan and scan", "MPV_VIDEO_HWDEC=D3D11VA", "OSD_VISIBILITY=Siempre oculto",
                            "OSD_SCALE_SIZE=50%", "OSD_TRANSPARENCY=Opaco", "OSD_VISUAL_STYLE=TopBar"}
            ' Each entry is split at its first '='. For example, "OSD_SCALE_SIZE=50%" writes key
            ' OSD_SCALE_SIZE with value "50%" into Archivos/Opciones.PELLAREL.
            ventana.Escribir_Settings("Archivos/Opciones.PELLAREL", opcion.Remove(opcion.IndexOf("=")), opcion.Substring(opcion.IndexOf("=") + 1))
        Next
        Dim elegidos As String = ventana.ConfigurarArgumentosMPV("", "Canal", False, False, True, False)
        ' This call differs from the previous one only in its fifth argument. With it False, the
        ' output starts with --cache=auto instead of a --cache-secs/--cache pair.
        Dim sinCache As String = ventana.ConfigurarArgumentosMPV("", "Canal", False, False, False, False)

        ' Defaults: 300 cache seconds, --cache=102400, no hardware decoding, direct3d output and
        ' OSD scale 1.5 with the box layout. --screen accepts any number, and the '+' signs of
        ' --geometry are escaped for the regex.
        Assert.Matches("^ --cache-secs=300 --cache=102400 --screen=\d+ --ytdl-format=NOT_SELECTED --ytdl-raw-options=no-cache-dir= --keep-open=yes --hwdec=no --vo=direct3d " &
                       "--script-opts=osc-seekbarstyle=slider,osc-scalewindowed=1.5,osc-scalefullscreen=1.5,osc-scaleforcedwindow=1.5,osc-vidscale=no,osc-layout=box,osc-visibility=auto,osc-boxalpha=127,osc-deadzonesize=0,osc-hidetimeout=2000,osc-minmousemove=0 " &
                       "--title=""MPV - El canal uno"" --geometry=50%x50%\+50%\+50% --force-window=yes ", porDefecto)
        ' The written options map one by one: RAM limit 512 gives --cache=524288 (512 × 1024), 50%
        ' gives scale 0.5, TopBar gives osc-layout=topbar, "Siempre oculto" gives
        ' osc-visibility=never, Opaco gives osc-boxalpha=0, and D3D11VA adds --vf=d3d11vpp. With
        ' these settings the title is in single quotes and nothing follows it.
        Assert.Matches("^ --cache-secs=0 --cache=524288 --network-timeout=600 --loop=force --screen=\d+ --ytdl-format=NOT_SELECTED --ytdl-raw-options=no-cache-dir= --keep-open=yes " &
                       "--no-input-cursor --fs --ontop --no-taskbar-progress --no-border --video-aspect=4:3 --panscan=1.0 --vo=opengl --hwdec=d3d11va --vf=d3d11vpp " &
                       "--script-opts=osc-seekbarstyle=slider,osc-scalewindowed=0.5,osc-scalefullscreen=0.5,osc-scaleforcedwindow=0.5,osc-vidscale=no,osc-layout=topbar,osc-visibility=never,osc-boxalpha=0,osc-deadzonesize=0,osc-hidetimeout=2000,osc-minmousemove=0 " &
                       "--title='MPV - Canal' ", elegidos)
        Assert.StartsWith(" --cache=auto --network-timeout=600 ", sinCache)
    End Sub

    <Fact>
    Public Sub AdaptarURLLiveStreamer_PasaLasOpcionesDeRTMPALaFormaDeStreamlink()
        Dim ventana As New Inicio

        ' Trace: the rtmp-raw= value replaces the leading URL, "-y canal" becomes y=canal, "-W
        ' url" becomes W=url, live=1 is kept, and the double-quoted app value is put in single
        ' quotes.
        Assert.Equal("rtmp://h/live y=canal W=http://h/p.swf live=1 app='a b'", ventana.AdaptarURLLiveStreamer("rtmp://x rtmp-raw=rtmp://h/live -y canal -W http://h/p.swf live=1 app=""a b"""))
        ' swfVfy=1 is dropped and swfUrl= is renamed swfVfy=, which leaves two spaces where the
        ' dropped option was.
        Assert.Equal("rtmp://h/live  swfVfy=http://h/p.swf", ventana.AdaptarURLLiveStreamer("rtmp://h/live swfVfy=1 swfUrl=http://h/p.swf"))
        ' A URL that is not RTMP passes through unchanged, dash options and double quotes
        ' included.
        Assert.Equal("http://h/a.m3u8 -y ""x""", ventana.AdaptarURLLiveStreamer("http://h/a.m3u8 -y ""x"""))
    End Sub

    <Fact>
    Public Sub UnClicEnUnCanalHLS_PasaPorStreamlinkConLaCalidadElegida_YElReproductorRecibeSuServidor()
        Dim ventana = Medios.Arrancar(Medios.Carpeta("Canal HLS", Medios.Url("live/master.m3u8")))
        ' With quality set to "Preguntar" the choice comes from a dialog. The queued "240p" is the
        ' answer that reaches Streamlink's arguments.
        ventana.Escribir_Settings("Archivos/Opciones.PELLAREL", "GLOBAL_PLAYBACK_QUALITY", "Preguntar")
        Programa.Respuestas.Enqueue("240p")

        Programa.Clic(ventana, "Canal HLS")

        Dim reproductor = Medios.Reproductor(ventana)
        Dim streamlink = CType(Programa.Campo(ventana, "Livestreamer"), Process)
        Dim procesos = CType(Programa.Campo(ventana, "Lista_Procesos_Reproduccion"), List(Of String))
        ' Lista_Procesos_Reproduccion holds one "playerId:helperId" entry per launch. The test
        ' waits until the pair for this launch is added.
        Programa.Esperar(Function() procesos.Contains(reproductor.Id & ":" & streamlink.Id))
        ' The choices follow the question, split by '|', with the best and worst ones marked.
        Assert.Equal("¿Que calidad prefieres?: 64k (worst)|240p|720p (best)", Programa.Dialogos.Single())
        Assert.Contains(" ""hls://" & Medios.Url("live/master.m3u8") & """ 240p ", streamlink.StartInfo.Arguments)
        Assert.Matches(" ""http://127\.0\.0\.1:\d+/""$", reproductor.StartInfo.Arguments)
        Medios.Terminar(ventana, reproductor, streamlink)
    End Sub

    <Fact>
    Public Sub LaComprobacionDeUnPrograma_NoSeTrabaCuandoEsteEscribeMasDeLoQueCabeEnLaTuberia()
        Dim ventana = Programa.Arrancar(Programa.CarpetaInstalada())

        ' "seq 100000" writes about 589 KB (18 + 270 + 3600 + 45000 + 540000 + 7 bytes), far more
        ' than a pipe holds. Running the call in a task lets the 30-second Wait detect a hang
        ' instead of blocking the test.
        Dim salida = Task.Run(Function() ventana.ObtenerOutputProceso_INSTANT("seq", "100000", True))

        Assert.True(salida.Wait(30000))
        Assert.Equal("0", salida.Result)
        ventana.Close()
    End Sub

    <Fact>
    Public Sub LasCalidades_SeEligenEntreLasQueListanYouTubeDLYStreamlink()
        Dim ventana = Medios.Arrancar(Medios.Carpeta())
        Medios.Item(ventana, "Canal", Medios.Url("live/master.m3u8"))
        Programa.Respuestas.Enqueue("hls-720p mp4 1280x720 2400k , avc1.4d401f, muxed (best)")
        ' Only two answers are queued because only the two "Preguntar" calls open a dialog. The
        ' "(flexible)" calls ask nothing and yield "best".
        Programa.Respuestas.Enqueue("720p (best)")

        ' The choice is not returned; each call leaves it in a field, which is read right after
        ' the call.
        ventana.ConfigurarCalidadYouTubeDL(Medios.Url("live/master.m3u8"), "Preguntar")
        Dim hls As String = Programa.Campo(ventana, "Calidad_Actual_YouTubeDL")
        ventana.ConfigurarCalidadYouTubeDL(Medios.Url("video.mp4"), "Preguntar (flexible)")
        Dim unico As String = Programa.Campo(ventana, "Calidad_Actual_YouTubeDL")
        ventana.ConfigurarCalidadLivestreamer(Medios.Url("live/master.m3u8"), "Preguntar")
        Dim variante As String = Programa.Campo(ventana, "Calidad_Actual_Livestreamer")
        ventana.ConfigurarCalidadLivestreamer(Medios.Url("live/240.m3u8"), "Preguntar (flexible)")

        ' Audio-only formats are offered only when there is nothing else; a video-only one gets the best audio.
        Assert.Equal({"¿Que calidad prefieres?: hls-240p mp4 426x240 240k , avc1.42c00d,mp4a.40.2|hls-720p mp4 1280x720 2400k , avc1.4d401f, muxed (best)",
                      "¿Que calidad prefieres?: 64k (worst)|240p|720p (best)"}, Programa.Dialogos)
        ' The chosen YouTube-DL line reduces to its format id, the text before the first space,
        ' plus "+bestaudio". The Streamlink answer "720p (best)" reduces to "720p".
        Assert.Equal({"hls-720p+bestaudio", "best", "720p", "best"}, {hls, unico, variante, CStr(Programa.Campo(ventana, "Calidad_Actual_Livestreamer"))})
    End Sub

    <Fact>
    Public Sub UnClicEnUnTorrent_LoAbrePeerflixEnLaCarpetaElegida_YElReproductorRecibeSuServidor()
        Dim torrent = Medios.Torrent()
        Dim ventana = Medios.Arrancar(Medios.Carpeta("Torrent", torrent))
        Dim destino = Programa.CarpetaNueva()
        ' The queued folder is the one handed back when the save location is asked for, and it
        ' reaches Peerflix as -f.
        Medios.Rutas.Enqueue(destino)

        Programa.Clic(ventana, "Torrent")

        Dim reproductor = Medios.Reproductor(ventana)
        Dim procesos = CType(Programa.Campo(ventana, "Lista_Procesos_Reproduccion"), List(Of String))
        Programa.Esperar(Function() procesos.Count = 1)
        ' For a torrent, the helper id after the ':' in the single list entry belongs to the
        ' Peerflix process.
        Dim peerflix = Process.GetProcessById(CInt(procesos.Single().Split(":"c)(1)))
        ' Peerflix's start info is kept in the same Livestreamer field used for Streamlink, and
        ' its arguments end with the torrent and the -f folder.
        Assert.EndsWith(" """ & torrent & """ -f """ & destino & """", CType(Programa.Campo(ventana, "Livestreamer"), Process).StartInfo.Arguments)
        Assert.Equal(reproductor.Id & ":" & peerflix.Id, procesos.Single())
        Assert.Matches(" ""http://127\.0\.0\.1:\d+/""$", reproductor.StartInfo.Arguments)
        Medios.Terminar(ventana, reproductor, peerflix)
    End Sub

    <Fact>
    Public Sub LasLineasDeErrorDeStreamlink_ReintentanConHLSVariant_OConElReproductor()
        Dim ventana = Medios.Arrancar(Medios.Carpeta())

        Medios.Item(ventana, "Canal", "hls://" & Medios.Url("live/master.m3u8"))
        ' This process's output line is handed straight to the handler, and the handler is
        ' expected to end it, which WaitForExit checks.
        Dim fallido = Medios.Dormido("Archivos/Python/Python.exe", "Streamlink.py")
        ventana.ProcessOutputHandler_Reproduccion(fallido, Medios.Linea("error: Could not open stream: Attempted to play a variant playlist, use 'hlsvariant://...' instead"))
        Dim variante = ventana.Leer_TAG_Item(Programa.Campo(ventana, "ultimo_item_lista_clickeado").Tag, "URL")
        Dim reproductor = Medios.Reproductor(ventana)
        Assert.True(fallido.WaitForExit(5000))
        Medios.Terminar(ventana, reproductor, CType(Programa.Campo(ventana, "Livestreamer"), Process))

        Dim protegido = Medios.Dormido("Archivos/Python/Python.exe", "Streamlink.py")
        ventana.ProcessOutputHandler_Reproduccion(protegido, Medios.Linea("error: This plugin does not support protected videos, try youtube-dl instead"))
        Dim directo = ventana.Leer_TAG_Item(Programa.Campo(ventana, "ultimo_item_lista_clickeado").Tag, "URL")
        reproductor = Medios.Reproductor(ventana)
        Assert.True(protegido.WaitForExit(5000))

        Assert.Equal("hlsvariant://" & Medios.Url("live/master.m3u8"), variante)
        Assert.Equal("PLAYER://hlsvariant://" & Medios.Url("live/master.m3u8"), directo)
        Assert.EndsWith(" """ & Medios.Url("live/master.m3u8") & """ ", reproductor.StartInfo.Arguments)
        Medios.Terminar(ventana, reproductor)
    End Sub

End Class
