Imports System.IO
Imports System.Windows.Forms
Imports System.Xml.XPath
Imports System.Text
Imports System.Text.RegularExpressions

Partial Public Class Inicio
    Inherits System.Windows.Forms.Form

#Region "Variables"

#Region "Acceso a herramientas de SO"

    ''' <summary>
    ''' Picks the youtube-dl format selector and stores it in Calidad_Actual_YouTubeDL for later
    ''' playback. It returns "" for the two fixed choices and for playlists, "OK" once a format is
    ''' set, Nothing if the user cancels, and "ERROR" if the exe is missing. Under On Error Resume
    ''' Next, a failing line is skipped and the method carries on.
    ''' </summary>
    Function ConfigurarCalidadYouTubeDL(ByVal URL As String, ByVal CALIDAD_ESPERADA As String) As String

        On Error Resume Next

        toolstriplabel5.Text = "Analizando datos externos (YouTube-DL)"

        ' The two fixed choices map straight to youtube-dl's own "best" and "worst" selectors, so
        ' the tool is never run for them.
        If CALIDAD_ESPERADA = "La mas alta" Then

            Calidad_Actual_YouTubeDL = "best"

            Return ""

        ElseIf CALIDAD_ESPERADA = "La mas baja" Then

            Calidad_Actual_YouTubeDL = "worst"

            Return ""

        End If

        '----------------

        Livestreamer = New Process
        Livestreamer.StartInfo.CreateNoWindow = True
        Livestreamer.EnableRaisingEvents = True
        Livestreamer.StartInfo.UseShellExecute = False

        ' Habilitado para LEER resultado del comando.
        Livestreamer.StartInfo.RedirectStandardOutput = True

        Livestreamer.StartInfo.FileName = "Archivos/MPV/youtube-dl.exe"

        Dim ADITIONAL_ARGS As String = ""

        '--add-header "Cookie:Hola=Si"

        'Comprobamos si hay argumentos aditionales

        Dim ARGS_RESULT As String = URL
        If ARGS_RESULT.Contains("|") Then

            ARGS_RESULT = ARGS_RESULT.Remove(0, ARGS_RESULT.IndexOf("|"))
            Dim LIST_OF_ARGS() As String = ARGS_RESULT.Split({"|"}, StringSplitOptions.None)
            For Each A In LIST_OF_ARGS

                If Not String.IsNullOrEmpty(A) Then

                    URL = URL.Replace("|" & A, "")

                    ' Only the first "=" becomes ":", so "Cookie=x=1" turns into the header
                    ' "Cookie:x=1" and keeps the "=" inside the value.
                    A = Replace(A, "=", ":", 1, 1)

                    ' Escapes such as \t become real characters. Quotes are dropped because the
                    ' header is wrapped in quotes on the command line.
                    A = Regex.Unescape(A)
                    A = A.Replace(Chr(34), "")

                    ADITIONAL_ARGS += " --add-header " & Chr(34) & A & Chr(34)

                End If

            Next

        End If

        '---------

        Dim URL_LIMPIO As String = URL
        URL_LIMPIO = Limpiar_Manejo_Interno_De_String(URL_LIMPIO, True)
        ' Quotes inside the URL are percent-encoded so they cannot close the quoted argument
        ' early.
        URL_LIMPIO = URL_LIMPIO.Replace(Chr(34), "%22")

        ' -F only lists the available formats. The playlist options keep the listing to the first
        ' entry, and each socket operation may wait up to 30 seconds.
        Livestreamer.StartInfo.Arguments = Chr(34) & URL_LIMPIO & Chr(34) & ADITIONAL_ARGS & " --no-cache-dir -F --flat-playlist --playlist-end 1 --socket-timeout 30"

        Livestreamer.StartInfo.WindowStyle = ProcessWindowStyle.Hidden

        '-----------------------------------------------------------

        Dim OUT_PUT As String = ""

        If IO.File.Exists(Livestreamer.StartInfo.FileName) Then

            ' Extra parameters come from the "PARAMETROS_CMD" field of the last clicked item's
            ' tag. They are added only when the exe exists.
            Livestreamer.StartInfo.Arguments += " " & Leer_TAG_Item(ultimo_item_lista_clickeado.tag, "PARAMETROS_CMD")
            Livestreamer.Start()

            ' Standard output is read to the end before WaitForExit. Waiting first could block
            ' forever once the redirected output buffer fills.
            OUT_PUT = Livestreamer.StandardOutput.ReadToEnd

            Livestreamer.WaitForExit()

            ' Playlist output has no per-video format table, so "best" is used without asking.
            If OUT_PUT.Contains(":playlist]") Then

                Calidad_Actual_YouTubeDL = "best"
                Return ""

            End If

            '--------

            Dim LISTA_MUXED As String = ""
            Dim LISTA_AUDIOONLY As String = ""

            ' The TextBox is used only to split the output into lines.
            Dim TEXTBOX_TMP As New TextBox

            TEXTBOX_TMP.Text = OUT_PUT

            Dim IsTitleDefined As Boolean = False
            ' Rows are collected only after the header line. The header itself is not collected,
            ' because the flag is tested before the check that sets it.
            For Each Linea In TEXTBOX_TMP.Lines

                If Not String.IsNullOrEmpty(Linea) Then

                    If IsTitleDefined = True Then

                        Linea = ReemplazarEspaciosMultiplesPorSimples(Linea, True)
                        ' Relabelling matters later: rows marked "muxed" get "+bestaudio" appended
                        ' to their format code.
                        Linea = Linea.Replace("video only", "muxed")

                        '---------

                        If Linea.Contains("MiB") Then

                            ' The size column is cut off at the last "MiB" ("GiB" below works the
                            ' same way). Then everything from one character before the last
                            ' remaining space is removed.
                            Linea = Linea.Remove(Linea.LastIndexOf("MiB"))
                            Linea = Linea.Remove(Linea.LastIndexOf(" ") - 1)

                        End If

                        If Linea.Contains("GiB") Then

                            Linea = Linea.Remove(Linea.LastIndexOf("GiB"))
                            Linea = Linea.Remove(Linea.LastIndexOf(" ") - 1)

                        End If

                        '---------

                        If Linea.ToLower.Contains("audio only") Then

                            ' Audio-only rows lose their label and are kept apart. They are
                            ' offered only when no other rows exist.
                            Linea = Linea.Replace("audio only", "")
                            LISTA_AUDIOONLY += Linea & vbNewLine

                        Else

                            LISTA_MUXED += Linea & vbNewLine

                        End If

                    End If

                    ' A line counts as the table header only if it contains all three words.
                    If Linea.Contains("resolution") And Linea.Contains("format") And Linea.Contains("extension") Then

                        IsTitleDefined = True

                    End If

                End If

            Next

            TEXTBOX_TMP.Dispose()

            If String.IsNullOrWhiteSpace(LISTA_MUXED) Then

                LISTA_MUXED = LISTA_AUDIOONLY

            End If

            ' With no rows at all, "best" is used and the call still counts as a success.
            If String.IsNullOrWhiteSpace(LISTA_MUXED) Then

                Calidad_Actual_YouTubeDL = "best"
                Return "OK"

            End If

            '----------

            Dim RESULTADO As String = "best"
            '17 audio ONLY
            '43 video ONLY
            '140 audio ONLY

            If (CALIDAD_ESPERADA = "Preguntar (flexible)" And countString(LISTA_MUXED, vbNewLine) <= 1) = True Then

                ' Each row ends in a newline. So with "Preguntar (flexible)" and at most one
                ' newline, the single row is taken without a dialog.
                RESULTADO = LISTA_MUXED.Replace(vbNewLine, "")

            Else

                ' Every other case lists the rows in an input box. An empty answer means the user
                ' cancelled.
                RESULTADO = MenuAccionesSimples.AbrirInputBox("¿Que calidad prefieres?", LISTA_MUXED, Nothing, Me)

            End If

            ' Whenever only one row exists and any answer is present, the answer is replaced by
            ' "best".
            If countString(LISTA_MUXED, vbNewLine) <= 1 And Not String.IsNullOrEmpty(RESULTADO) Then

                RESULTADO = "best"

            End If

            If String.IsNullOrEmpty(RESULTADO) Then

                ' Cancelling stops the pending task, and Nothing tells the caller to go no
                ' further.
                Cancelar_Tarea_THREADSAFE()

                Return Nothing

            ElseIf RESULTADO.Contains(" ") Then

                ' The format code is the first word of the row. For example, "137 mp4 1920x1080
                ' muxed" gives "137+bestaudio".
                Calidad_Actual_YouTubeDL = RESULTADO.Remove(RESULTADO.IndexOf(" "))
                If RESULTADO.ToLower.Contains("muxed") Then

                    Calidad_Actual_YouTubeDL &= "+bestaudio"

                End If

            Else

                Calidad_Actual_YouTubeDL = RESULTADO

            End If

            Return "OK"

        Else

            MsgBox_Custom.AbrirMsgBox("Error", "YouTube-DL no encontrado.", Me)
            Return "ERROR"

        End If

    End Function

    ''' <summary>
    ''' Runs of two or more spaces collapse to one, and then at most one space is trimmed from each
    ''' end. For example, "  a   b " becomes " a b " and then "a b". Callers use it to normalize
    ''' youtube-dl table rows.
    ''' </summary>
    Function ReemplazarEspaciosMultiplesPorSimples(ByVal INPUT As String, ByVal QUITAR_ESPACIADO_INICIO_FIN As Boolean)

        Dim OUTPUT As String = Regex.Replace(INPUT, " {2,}", " ")

        '---------

        If QUITAR_ESPACIADO_INICIO_FIN = True Then

            If OUTPUT.StartsWith(" ") Then

                OUTPUT = OUTPUT.Remove(0, 1)

            End If

            If OUTPUT.EndsWith(" ") Then

                OUTPUT = OUTPUT.Remove(OUTPUT.Length - 1)

            End If

        End If

        Return OUTPUT

    End Function

    ''' <summary>
    ''' Rewrites the link to a mobile YouTube page and downloads it with an "Android" user agent. It
    ''' returns True when the page, compared case-insensitively, contains "live_badge".
    ''' </summary>
    Function ComprobarLinkYouTubeDL_Si_Es_HLS(ByVal URL As String) As Boolean

        On Error Resume Next

        '\\\\\\\\\\\\\\\\\\

        URL = URL.Replace("http://", "https://")
        URL = URL.Replace("https://www.", "https://")

        If Not URL.Contains("m.youtube.com") Then

            URL = URL.Replace("youtube.com", "m.youtube.com")

        End If

        '\\\\\\\\\\\\\\\\\\

        '//////////

        URL = URL.Replace("watch?v=", "watch]v=")

        ' "watch?v=" is masked so that only other query strings are cut. For example,
        ' ".../watch?v=a&t=5" keeps "&t=5", while ".../live?x=1" loses "?x=1".
        If URL.Contains("?") Then

            URL = URL.Remove(URL.IndexOf("?"))

        End If

        URL = URL.Replace("watch]v=", "watch?v=")

        '//////////

        If URL.Contains("?") Then

            ' The mobile parameters are joined with "&" when a query already exists and with "?"
            ' otherwise.
            URL &= "&ajax=1&layout=mobile&tsp=1"

        Else

            URL &= "?ajax=1&layout=mobile&tsp=1"

        End If


        '///////////////

        Descargador_HTML.Headers.Clear()
        Descargador_HTML.Headers(Net.HttpRequestHeader.UserAgent) = "Android"
        Dim RESULTADO_DESCARGA As String = Descargador_HTML.DownloadString(URL)

        ' A JSON redirect is followed once. The offset 13 is the length of the quoted "location"
        ' key plus the colon, space and opening quote, so the value starts right there.
        If RESULTADO_DESCARGA.Contains("""result"": ""redirect""") Then

            RESULTADO_DESCARGA = RESULTADO_DESCARGA.Remove(0, RESULTADO_DESCARGA.IndexOf("""location""") + 13)
            RESULTADO_DESCARGA = RESULTADO_DESCARGA.Remove(RESULTADO_DESCARGA.IndexOf(""""c))

            RESULTADO_DESCARGA = RESULTADO_DESCARGA.Replace("\/", "/")

            ' Only the path up to the first backslash is kept and then prefixed with the mobile
            ' host. If there is no backslash, the failing Remove is skipped and the whole path is
            ' kept.
            RESULTADO_DESCARGA = RESULTADO_DESCARGA.Remove(RESULTADO_DESCARGA.IndexOf("\"))
            RESULTADO_DESCARGA = "https://m.youtube.com" & RESULTADO_DESCARGA

            Descargador_HTML.Headers.Clear()
            Descargador_HTML.Headers(Net.HttpRequestHeader.UserAgent) = "Android"
            RESULTADO_DESCARGA = Descargador_HTML.DownloadString(RESULTADO_DESCARGA)

        End If


        If RESULTADO_DESCARGA.ToLower.Contains("live_badge") = True Then

            Return True

        End If

        Return False

        '///////////////

    End Function

#End Region

#Region "Manejo de Favoritos"

    Sub TimerEnable(ByRef tmr As Timer, ByVal enable As Boolean)

        tmr.Enabled = enable

    End Sub

    ''' <summary>
    ''' Makes sure Archivos/Favoritos.m3u exists and starts with "#EXTM3U". The entry is appended,
    ''' wrapped in newlines, only when its exact text is not already in the file. Whitespace-only
    ''' lines are then removed and the whole file is rewritten as UTF-8.
    ''' </summary>
    Sub Agregar_A_Favoritos(ByVal CODIGO_M3U As String)

        'si no existe creamos un nuevo archivo
        Dim ARCHIVO As String = "Archivos/Favoritos.m3u"

        Dim CARPETA As String = ARCHIVO
        ' The folder is the part of the path before the last "/", here "Archivos".
        If CARPETA.Contains("/") Then

            CARPETA = CARPETA.Remove(CARPETA.LastIndexOf("/"))

            If Not Directory.Exists(CARPETA) Then

                Directory.CreateDirectory(CARPETA)

            End If

        End If

        If Not File.Exists(ARCHIVO) Then

            File.WriteAllText(ARCHIVO, "", System.Text.Encoding.UTF8)

        End If

        '-------------

        Dim CONTENIDO As String = File.ReadAllText(ARCHIVO, System.Text.Encoding.UTF8)

        If Not CONTENIDO.StartsWith("#EXTM3U") Then

            CONTENIDO = "#EXTM3U" & vbNewLine & CONTENIDO

        End If

        '-------------------

        Dim CONTENIDO_FINAL As String = CONTENIDO

        ' The duplicate test matches substrings, so an entry contained inside a longer existing
        ' entry counts as already present.
        If Not CONTENIDO_FINAL.Contains(CODIGO_M3U) Then

            'agregamos saltos de linea para separar la entrada de las demas (precaucion extra)
            CONTENIDO_FINAL += vbNewLine & CODIGO_M3U & vbNewLine

        End If

        'eliminamos basura residual de linea
        CONTENIDO_FINAL = Regex.Replace(CONTENIDO_FINAL, "^\s+$[\r\n]*", "", RegexOptions.Multiline)

        'guardamos los cambios en el disco

        File.WriteAllText(ARCHIVO, CONTENIDO_FINAL, System.Text.Encoding.UTF8)

    End Sub

    ''' <summary>
    ''' Uses the same file setup as Agregar_A_Favoritos. It removes every occurrence of the entry
    ''' text, and the blank-line cleanup then closes the gaps it leaves.
    ''' </summary>
    Sub Quitar_De_Favoritos(ByVal CODIGO_M3U As String)

        'si no existe creamos un nuevo archivo
        Dim ARCHIVO As String = "Archivos/Favoritos.m3u"

        Dim CARPETA As String = ARCHIVO
        If CARPETA.Contains("/") Then

            CARPETA = CARPETA.Remove(CARPETA.LastIndexOf("/"))

            If Not Directory.Exists(CARPETA) Then

                Directory.CreateDirectory(CARPETA)

            End If

        End If

        If Not File.Exists(ARCHIVO) Then

            File.WriteAllText(ARCHIVO, "", System.Text.Encoding.UTF8)

        End If

        '-------------

        Dim CONTENIDO As String = File.ReadAllText(ARCHIVO, System.Text.Encoding.UTF8)

        If Not CONTENIDO.StartsWith("#EXTM3U") Then

            CONTENIDO = "#EXTM3U" & vbNewLine & CONTENIDO

        End If

        '-------------

        Dim CONTENIDO_FINAL As String = CONTENIDO

        If CONTENIDO_FINAL.Contains(CODIGO_M3U) Then

            CONTENIDO_FINAL = CONTENIDO_FINAL.Replace(CODIGO_M3U, "")

        End If

        'eliminamos basura residual de linea
        CONTENIDO_FINAL = Regex.Replace(CONTENIDO_FINAL, "^\s+$[\r\n]*", "", RegexOptions.Multiline)

        'guardamos los cambios en el disco

        File.WriteAllText(ARCHIVO, CONTENIDO_FINAL, System.Text.Encoding.UTF8)

    End Sub

#End Region

#Region "Manejo de Historial"
    'la implementacion es parcial

#Region "Control"

    Function Agregar_Al_Historial(ByVal Nombre As String, ByVal URL As String)

        ' An empty list is handled separately because Obtener_URL_Historial always reads the last
        ' item.
        If Historial_Navegacion.Items.Count >= 1 Then

            If Not Obtener_URL_Historial(False).Contains(URL) Then

                Historial_Navegacion.Items.Add(Nombre & ",PELLAREL_HISTORY_URL://" & URL)

            End If

        Else

            Historial_Navegacion.Items.Add(Nombre & ",PELLAREL_HISTORY_URL://" & URL)

        End If

    End Function


    ''' <summary>
    ''' Returns the name part of the newest entry, meaning the text before the marker. An empty list
    ''' or an entry without the marker throws, and the method returns "".
    ''' </summary>
    Function Obtener_Nombre_Historial() As String

        Try

            Return Historial_Navegacion.Items(Historial_Navegacion.Items.Count - 1).remove(Historial_Navegacion.Items(Historial_Navegacion.Items.Count - 1).indexof(",PELLAREL_HISTORY_URL://"))

        Catch

            Return ""

        End Try

    End Function

    Function Obtener_URL_Historial(Optional QuitarArgumentosManejoInterno As Boolean = True) As String
        On Error Resume Next

        Dim RESULTADO As String = Historial_Navegacion.Items(Historial_Navegacion.Items.Count - 1).remove(0, Historial_Navegacion.Items(Historial_Navegacion.Items.Count - 1).indexof(",PELLAREL_HISTORY_URL://") + ",PELLAREL_HISTORY_URL://".Length)

        If QuitarArgumentosManejoInterno = True Then

            If RESULTADO.Contains("[PELLAREL_LIST_SELECTED_CATEGORY]") Then

                RESULTADO = RESULTADO.Remove(RESULTADO.IndexOf("[PELLAREL_LIST_SELECTED_CATEGORY]"))

            End If

            If RESULTADO.Contains("[PELLAREL_LIST_SELECTED_FULLSEARCH]") Then

                RESULTADO = RESULTADO.Remove(RESULTADO.IndexOf("[PELLAREL_LIST_SELECTED_FULLSEARCH]"))

            End If

        End If

        Return RESULTADO

    End Function

#End Region

#End Region

#End Region

End Class
