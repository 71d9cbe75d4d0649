' Stand-in for Python running Streamlink.py (Archivos/Python/Python.exe on
' Archivos/Streamlink/Streamlink.py), which BriteNor runs to ask whether Streamlink takes an
' address (--can-handle-url-no-redirect), to list its streams (no quality given), to serve one to
' the player (--player-external-http) and to download one (-o file). It takes what Streamlink's
' hls and http plugins take: hls://, hlsvariant:// and .m3u8 addresses, whose variants are its
' streams, and httpstream://. It prints Streamlink's lines and serves or writes the stream, until
' the stream ends or the process is interrupted.
Imports System.Text.RegularExpressions

Module Streamlink

    Function Main(args As String()) As Integer
        AtenderInterrupcion()
        Dim url = "", calidad = "", salida = "", servidor = False
        Dim sinValor = {"--http-no-ssl-verify", "--no-version-check", "--player-external-http", "-f", "--force"}
        ' The first argument is the script.
        Dim i = 1
        While i < args.Length
            Dim valor = If(i + 1 < args.Length, args(i + 1), "")
            Select Case args(i)
                Case "--can-handle-url-no-redirect" : Return If(Plugin(valor) Is Nothing, 1, 0)
                Case "--http-header" : AgregarCabecera(valor, "="c)
                Case "-o", "--output" : salida = valor
                Case Else
                    If args(i) = "--player-external-http" Then servidor = True
                    If Not args(i).StartsWith("-") Then
                        If url = "" Then
                            url = args(i)
                        ElseIf calidad = "" Then
                            calidad = args(i)
                        End If
                    End If
                    If Not args(i).StartsWith("-") OrElse sinValor.Contains(args(i)) Then i -= 1
            End Select
            i += 2
        End While

        Dim nombre = Plugin(url)
        If nombre Is Nothing Then
            Console.WriteLine("error: No plugin can handle URL: " & url)
            Return 1
        End If
        Console.WriteLine("[cli][info] Found matching plugin " & nombre & " for URL " & url)
        Dim streams As List(Of KeyValuePair(Of String, String))
        Try
            streams = LeerStreams(nombre, Regex.Replace(url, "^(hls|hlsvariant|httpstream)://", ""))
        Catch ex As Exception When TypeOf ex Is Net.WebException OrElse TypeOf ex Is IOException OrElse TypeOf ex Is UriFormatException
            Console.WriteLine("error: No playable streams found on this URL: " & url)
            Return 1
        End Try
        Dim disponibles = String.Join(", ", streams.Select(Function(s, n) s.Key & If(streams.Count = 1, " (worst, best)", If(n = 0, " (worst)", If(n = streams.Count - 1, " (best)", "")))))
        If calidad = "" Then
            Console.WriteLine("[cli][info] Available streams: " & disponibles)
            Return 0
        End If
        Dim elegido = calidad.Split(","c).Select(Function(c) Elegir(streams, c.Trim())).FirstOrDefault(Function(s) s IsNot Nothing)
        If elegido Is Nothing Then
            Console.WriteLine("error: The specified stream(s) '" & calidad & "' could not be found." & vbLf & "       Available streams: " & disponibles)
            Return 1
        End If

        Console.WriteLine("[cli][info] Opening stream: " & elegido.Value.Key & " (" & nombre & ")")
        Dim fuentes As IEnumerable(Of String) = {elegido.Value.Value}
        Try
            If nombre = "hls" Then
                Dim texto = LeerTexto(elegido.Value.Value)
                If Flujo.Variantes(elegido.Value.Value, texto).Count > 0 Then
                    Console.WriteLine("error: Could not open stream: Attempted to play a variant playlist, use 'hlsvariant://" & elegido.Value.Value & "' instead")
                    Return 1
                End If
                ' Any key method other than NONE is refused here, whereas Streamlink decrypts
                ' AES-128 segments itself.
                If Regex.IsMatch(texto, "#EXT-X-KEY:.*METHOD=(?!NONE)") Then
                    Console.WriteLine("error: This plugin does not support protected videos, try youtube-dl instead")
                    Return 1
                End If
                fuentes = Segmentos(elegido.Value.Value)
            Else
                Abrir(elegido.Value.Value, 0).Close()
            End If
        Catch ex As Exception When TypeOf ex Is Net.WebException OrElse TypeOf ex Is IOException
            Console.WriteLine("error: Could not open stream: " & ex.Message)
            Return 1
        End Try

        If salida <> "" Then
            Dim inicio = Date.Now
            Using destino = File.Create(salida)
                Copiar(fuentes, destino, Sub(escritos, largo, piezas, final)
                                             Dim segundos = Math.Max((Date.Now - inicio).TotalSeconds, 0.001)
                                             Dim tiempo = TimeSpan.FromSeconds(segundos)
                                             Console.WriteLine("[download][" & Path.GetFileName(salida) & "] Written " & Tamaño(escritos) & " (" &
                                                               If(tiempo.TotalMinutes >= 1, CInt(Math.Floor(tiempo.TotalMinutes)) & "m" & tiempo.Seconds.ToString("00"), tiempo.Seconds.ToString()) & "s @ " & Tamaño(escritos / segundos) & "/s)")
                                         End Sub)
            End Using
        ElseIf servidor Then
            Servir(Sub(direccion)
                       Console.WriteLine("[cli][info] Starting server, access with one of:")
                       Console.WriteLine("[cli][info]  " & direccion)
                   End Sub,
                   Sub(contexto)
                       Console.WriteLine("[cli][info] Got HTTP request from " & contexto.Request.RemoteEndPoint.Address.ToString())
                       contexto.Response.SendChunked = True
                       Copiar(fuentes, contexto.Response.OutputStream, Sub(escritos, largo, piezas, final)
                                                                         End Sub)
                   End Sub)
        Else
            Console.WriteLine("error: The default player (VLC) does not seem to be installed. You must specify the path to a player executable with --player.")
            Return 1
        End If
        Console.WriteLine("[cli][info] Stream ended")
        Return 0
    End Function

    ''' <summary>The plugin that takes the address: hls, http, or none.</summary>
    Function Plugin(url As String) As String
        Dim minusculas = url.ToLower()
        If minusculas.StartsWith("hls://") OrElse minusculas.StartsWith("hlsvariant://") Then Return "hls"
        If minusculas.StartsWith("httpstream://") Then Return "http"
        If Regex.IsMatch(minusculas, "^https?://[^?#]*\.m3u8([?#]|$)") Then Return "hls"
        Return Nothing
    End Function

    ''' <summary>The streams by name, worst first: an HLS stream's variants by height, else "live".</summary>
    Function LeerStreams(nombre As String, url As String) As List(Of KeyValuePair(Of String, String))
        Dim streams As New List(Of KeyValuePair(Of String, String))
        If nombre = "hls" Then
            For Each v In Flujo.Variantes(url, LeerTexto(url))
                Dim clave = If(v.Alto > 0, v.Alto & "p", (v.AnchoDeBanda \ 1000) & "k")
                If Not streams.Any(Function(s) s.Key = clave) Then streams.Add(New KeyValuePair(Of String, String)(clave, v.Url))
            Next
        Else
            Abrir(url, 0).Close()
        End If
        If streams.Count = 0 Then streams.Add(New KeyValuePair(Of String, String)("live", url))
        Return streams
    End Function

    Function Elegir(streams As List(Of KeyValuePair(Of String, String)), calidad As String) As KeyValuePair(Of String, String)?
        ' Only "best", "worst" and exact stream names are matched. Streamlink also accepts names
        ' such as "720p_alt" through its own synonyms and comparisons, which give nothing here.
        If calidad = "best" Then Return streams.Last
        If calidad = "worst" Then Return streams.First
        For Each s In streams
            If s.Key = calidad Then Return s
        Next
        Return Nothing
    End Function

End Module
