' Shared by the stand-ins for youtube-dl, Streamlink and Peerflix: reads an address (http, https
' or a local file) with the request headers given, follows HLS playlists (a master playlist's
' variants, a media playlist's segments, reloaded while the stream is live), copies what it reads
' with a progress report, and serves over HTTP on the loopback address. An interrupt (SIGINT, as
' BriteNor's console killer sends) ends a stand-in where it is.
Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

Module Flujo

    ReadOnly Cabeceras As New List(Of String())

    <DllImport("libc")>
    Private Function signal(senal As Integer, manejador As IntPtr) As IntPtr
    End Function

    ''' <summary>
    ''' Lets an interrupt (SIGINT) end the process even when its starter ignored interrupts, as a
    ''' program started in the background of a shell does.
    ''' </summary>
    Public Sub AtenderInterrupcion()
        signal(2, IntPtr.Zero)
    End Sub

    ''' <summary>A request header written "Name" separator "value".</summary>
    Public Sub AgregarCabecera(cabecera As String, separador As Char)
        Dim i = cabecera.IndexOf(separador)
        If i > 0 Then Cabeceras.Add({cabecera.Remove(i).Trim(), cabecera.Substring(i + 1).Trim()})
    End Sub

    ''' <summary>Opens an address for reading; largo is its length, or -1 when unknown.</summary>
    Public Function Abrir(url As String, ByRef largo As Long) As Stream
        If Not url.Contains("://") OrElse url.StartsWith("file://") Then
            Dim archivo = File.OpenRead(If(url.StartsWith("file://"), New Uri(url).LocalPath, url))
            largo = archivo.Length
            Return archivo
        End If
        Dim pedido = CType(WebRequest.Create(url), HttpWebRequest)
        For Each c In Cabeceras
            Select Case c(0).ToLower()
                Case "user-agent" : pedido.UserAgent = c(1)
                Case "referer" : pedido.Referer = c(1)
                Case "accept" : pedido.Accept = c(1)
                Case Else
                    Try
                        pedido.Headers(c(0)) = c(1)
                    Catch ex As ArgumentException
                    End Try
            End Select
        Next
        Dim respuesta = pedido.GetResponse()
        largo = respuesta.ContentLength
        Return respuesta.GetResponseStream()
    End Function

    Public Function LeerTexto(url As String) As String
        Using lector As New StreamReader(Abrir(url, 0))
            Return lector.ReadToEnd()
        End Using
    End Function

    ''' <summary>Whether the address holds a playlist (#EXTM3U) rather than media.</summary>
    Public Function EsListaHls(url As String) As Boolean
        Dim inicio(6) As Byte
        Using entrada = Abrir(url, 0)
            Dim leidos = 0
            While leidos < 7
                Dim n = entrada.Read(inicio, leidos, 7 - leidos)
                If n = 0 Then Exit While
                leidos += n
            End While
        End Using
        Return Text.Encoding.ASCII.GetString(inicio) = "#EXTM3U"
    End Function

    Public Function Resolver(baseUrl As String, ruta As String) As String
        If Not baseUrl.Contains("://") Then Return Path.Combine(Path.GetDirectoryName(baseUrl), ruta)
        Return New Uri(New Uri(baseUrl), ruta).ToString()
    End Function

    Public Function Atributo(linea As String, nombre As String) As String
        Dim m = Regex.Match(linea, "[:,]" & nombre & "=(""[^""]*""|[^,]*)")
        Return m.Groups(1).Value.Trim(""""c)
    End Function

    ''' <summary>One stream of a master playlist.</summary>
    Public Class Variante
        Public Url As String
        Public Ancho, Alto As Integer
        Public AnchoDeBanda As Long
        Public Codecs As String
    End Class

    ''' <summary>The variants of a master playlist, lowest bandwidth first; none for a media playlist.</summary>
    Public Function Variantes(url As String, texto As String) As List(Of Variante)
        Dim lista As New List(Of Variante)
        Dim lineas = texto.Split({vbCrLf, vbLf}, StringSplitOptions.None)
        For i = 0 To lineas.Length - 2
            If Not lineas(i).StartsWith("#EXT-X-STREAM-INF:") Then Continue For
            Dim v As New Variante With {.Url = Resolver(url, lineas(i + 1).Trim()), .Codecs = Atributo(lineas(i), "CODECS")}
            Long.TryParse(Atributo(lineas(i), "BANDWIDTH"), v.AnchoDeBanda)
            Dim resolucion = Atributo(lineas(i), "RESOLUTION").Split("x"c)
            If resolucion.Length = 2 Then
                Integer.TryParse(resolucion(0), v.Ancho)
                Integer.TryParse(resolucion(1), v.Alto)
            End If
            lista.Add(v)
        Next
        Return lista.OrderBy(Function(v) v.AnchoDeBanda).ToList()
    End Function

    ''' <summary>
    ''' The segments of a media playlist in order; a live one (no #EXT-X-ENDLIST) is read again
    ''' every target duration for new segments, for as long as it is live.
    ''' </summary>
    Public Iterator Function Segmentos(url As String) As IEnumerable(Of String)
        Dim vistos As New HashSet(Of String)
        Do
            Dim texto = LeerTexto(url)
            For Each linea In texto.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
                If Not linea.StartsWith("#") AndAlso vistos.Add(linea.Trim()) Then Yield Resolver(url, linea.Trim())
            Next
            If texto.Contains("#EXT-X-ENDLIST") Then Return
            Dim espera = 1
            Integer.TryParse(Regex.Match(texto, "#EXT-X-TARGETDURATION:(\d+)").Groups(1).Value, espera)
            Threading.Thread.Sleep(Math.Max(espera, 1) * 1000)
        Loop
    End Function

    ''' <summary>
    ''' Copies the sources one after another into destino, calling informar at most twice a second
    ''' and once at the end (final True) with the bytes written, the length of the source being
    ''' read (-1 when unknown) and the sources done. Returns the bytes written.
    ''' </summary>
    Public Function Copiar(fuentes As IEnumerable(Of String), destino As Stream, informar As Action(Of Long, Long, Integer, Boolean)) As Long
        Dim total As Long = 0, largo As Long = -1, ultimo = Date.MinValue, piezas = 0
        Dim bufer(65535) As Byte
        For Each fuente In fuentes
            Using entrada = Abrir(fuente, largo)
                Do
                    Dim n = entrada.Read(bufer, 0, bufer.Length)
                    If n = 0 Then Exit Do
                    destino.Write(bufer, 0, n)
                    total += n
                    If (Date.Now - ultimo).TotalSeconds >= 0.5 Then
                        ultimo = Date.Now
                        informar(total, largo, piezas, False)
                    End If
                Loop
            End Using
            piezas += 1
        Next
        informar(total, largo, piezas, True)
        Return total
    End Function

    ''' <summary>Bytes as youtube-dl writes them: 1.50MiB.</summary>
    Public Function Tamaño(bytes As Double) As String
        Dim unidades = {"B", "KiB", "MiB", "GiB"}
        Dim u = 0
        While bytes >= 1024 AndAlso u < unidades.Length - 1
            bytes /= 1024
            u += 1
        End While
        Return bytes.ToString("0.00", Globalization.CultureInfo.InvariantCulture) & unidades(u)
    End Function

    ''' <summary>
    ''' Serves every request on a free loopback port with servir, for as long as the process runs.
    ''' Calls anunciar with the server's address first.
    ''' </summary>
    Public Sub Servir(anunciar As Action(Of String), servir As Action(Of HttpListenerContext))
        Dim libre As New TcpListener(IPAddress.Loopback, 0)
        libre.Start()
        Dim puerto = CType(libre.LocalEndpoint, IPEndPoint).Port
        libre.Stop()
        Dim servidor As New HttpListener
        servidor.Prefixes.Add("http://127.0.0.1:" & puerto & "/")
        servidor.Start()
        anunciar("http://127.0.0.1:" & puerto & "/")
        Do
            Dim contexto = servidor.GetContext()
            Threading.Tasks.Task.Run(Sub()
                                         Try
                                             servir(contexto)
                                             contexto.Response.Close()
                                         Catch ex As Exception
                                             contexto.Response.Abort()
                                         End Try
                                     End Sub)
        Loop
    End Sub

End Module
