' Stand-in for youtube-dl.exe (Archivos/MPV/youtube-dl.exe), which BriteNor runs to list the
' formats of an address (-F) and to download one (-f FORMAT -o "file".%(ext)s). Like youtube-dl's
' generic extractor it takes a media file served at the address, or an HLS stream whose variants
' are its formats. It prints youtube-dl's lines and writes the file, until done or interrupted.
Module YoutubeDL

    Class Formato
        Public Codigo, Extension, Resolucion, Nota, Url As String
        Public Hls As Boolean
    End Class

    Function Main(args As String()) As Integer
        AtenderInterrupcion()
        Dim url = "", elegido = "best", salida = "%(title)s.%(ext)s", listar = False
        Dim i = 0
        While i < args.Length
            Dim valor = If(i + 1 < args.Length, args(i + 1), "")
            Select Case args(i)
                Case "--add-header" : AgregarCabecera(valor, ":"c)
                Case "-f" : elegido = valor
                Case "-o" : salida = valor
                ' These four options are consumed together with their value and otherwise ignored,
                ' while youtube-dl applies each of them.
                Case "--sub-format", "--ffmpeg-location", "--playlist-end", "--socket-timeout"
                Case Else
                    If args(i) = "-F" Then listar = True
                    If Not args(i).StartsWith("-") AndAlso url = "" Then url = args(i)
                    i -= 1
            End Select
            i += 2
        End While
        Dim titulo = Path.GetFileNameWithoutExtension(url.Split("?"c)(0).TrimEnd("/"c))
        Console.WriteLine("[generic] " & titulo & ": Requesting header")
        Try
            Dim formatos = LeerFormatos(url)
            If listar Then
                Console.WriteLine("[info] Available formats for " & titulo & ":")
                Console.WriteLine("format code  extension  resolution note")
                For Each f In formatos
                    Console.WriteLine(f.Codigo.PadRight(13) & f.Extension.PadRight(11) & f.Resolucion.PadRight(11) & f.Nota & If(f Is formatos.Last, " (best)", ""))
                Next
                Return 0
            End If
            Dim formato = Elegir(formatos, elegido)
            If formato Is Nothing Then
                Console.WriteLine("ERROR: requested format not available")
                Return 1
            End If
            Dim archivo = salida.Replace("%(ext)s", formato.Extension).Replace("%(title)s", titulo)
            If File.Exists(archivo) Then
                Console.WriteLine("[download] " & archivo & " has already been downloaded")
                Return 0
            End If
            Dim fuentes As IEnumerable(Of String) = {formato.Url}
            Dim fragmentos = 0
            If formato.Hls Then
                Console.WriteLine("[hlsnative] Downloading m3u8 manifest")
                Dim texto = LeerTexto(formato.Url)
                If texto.Contains("#EXT-X-ENDLIST") Then fragmentos = texto.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries).Count(Function(l) Not l.StartsWith("#"))
                If fragmentos > 0 Then Console.WriteLine("[hlsnative] Total fragments: " & fragmentos)
                fuentes = Segmentos(formato.Url)
            End If
            Console.WriteLine("[download] Destination: " & archivo)
            Dim inicio = Date.Now, escrito As Long
            Using destino = File.Create(archivo)
                escrito = Copiar(fuentes, destino, Sub(escritos, largo, piezas, final) Informar(inicio, escritos, largo, piezas, fragmentos, final))
            End Using
            Console.WriteLine("[download] 100% of " & Tamaño(escrito) & " in " & (Date.Now - inicio).ToString("mm\:ss"))
            Return 0
        Catch ex As Exception When TypeOf ex Is Net.WebException OrElse TypeOf ex Is IOException OrElse TypeOf ex Is UriFormatException
            Console.WriteLine("ERROR: Unable to download webpage: " & ex.Message)
            Return 1
        End Try
    End Function

    ''' <summary>The media file at the address, or the HLS stream's variants, lowest first.</summary>
    Function LeerFormatos(url As String) As List(Of Formato)
        If Not EsListaHls(url) Then
            Dim extension = Path.GetExtension(url.Split("?"c)(0)).TrimStart("."c)
            If extension = "" Then extension = "mp4"
            Return New List(Of Formato) From {New Formato With {.Codigo = extension, .Extension = extension, .Resolucion = "unknown", .Nota = "", .Url = url}}
        End If
        Dim variantes = Flujo.Variantes(url, LeerTexto(url))
        If variantes.Count = 0 Then Return New List(Of Formato) From {New Formato With {.Codigo = "hls", .Extension = "mp4", .Resolucion = "unknown", .Nota = "", .Url = url, .Hls = True}}
        Return variantes.Select(Function(v) New Formato With {
            .Codigo = "hls-" & If(v.Alto > 0, v.Alto & "p", (v.AnchoDeBanda \ 1000) & "k"),
            .Extension = "mp4",
            .Resolucion = If(v.Alto > 0, v.Ancho & "x" & v.Alto, If(Tiene(v.Codecs, "mp4a", "ac-3", "ec-3", "opus") AndAlso Not Tiene(v.Codecs, "avc", "hvc", "hev", "vp0", "av01"), "audio only", "unknown")),
            .Nota = ((v.AnchoDeBanda \ 1000) & "k").PadLeft(6) & If(v.Codecs = "", "", " , " & v.Codecs) &
                    If(v.Codecs <> "" AndAlso Not Tiene(v.Codecs, "mp4a", "ac-3", "ec-3", "opus"), ", video only", ""),
            .Url = v.Url, .Hls = True}).ToList()
    End Function

    Function Tiene(codecs As String, ParamArray nombres As String()) As Boolean
        Return nombres.Any(Function(n) codecs.Contains(n))
    End Function

    ''' <summary>"best", "worst" or a format code; alternatives after "/", the first part of "a+b".</summary>
    Function Elegir(formatos As List(Of Formato), elegido As String) As Formato
        For Each alternativa In elegido.Split("/"c)
            ' Only the part before "+" is fetched, so nothing is merged. youtube-dl downloads each
            ' part of "a+b" and merges them with ffmpeg.
            Dim codigo = alternativa.Split("+"c)(0)
            ' "bestvideo" takes the last format even when it is audio only or the only format,
            ' while youtube-dl picks only among formats that carry video.
            If codigo = "best" OrElse codigo = "bestvideo" Then Return formatos.Last
            If codigo = "worst" OrElse codigo = "worstvideo" Then Return formatos.First
            Dim formato = formatos.FirstOrDefault(Function(f) f.Codigo = codigo)
            If formato IsNot Nothing Then Return formato
        Next
        Return Nothing
    End Function

    ''' <summary>youtube-dl's progress line: by bytes for a file, by fragments for HLS.</summary>
    Sub Informar(inicio As Date, escritos As Long, largo As Long, piezas As Integer, fragmentos As Integer, final As Boolean)
        Dim segundos = Math.Max((Date.Now - inicio).TotalSeconds, 0.001)
        Dim velocidad = Tamaño(escritos / segundos) & "/s"
        Dim estimado As Double = -1, hecho As Double
        If fragmentos > 0 Then
            estimado = If(piezas > 0, escritos / piezas * fragmentos, escritos)
            hecho = If(final, 1, piezas / fragmentos)
        ElseIf largo > 0 Then
            estimado = largo
            hecho = If(final, 1, escritos / largo)
        End If
        Dim linea As String
        If estimado < 0 Then
            linea = "[download] " & Tamaño(escritos).PadLeft(10) & " at " & velocidad & " (" & TimeSpan.FromSeconds(segundos).ToString("hh\:mm\:ss") & ")"
        Else
            Dim resta = TimeSpan.FromSeconds(If(hecho > 0, segundos * (1 - hecho) / hecho, 0))
            linea = "[download] " & (hecho * 100).ToString("0.0", Globalization.CultureInfo.InvariantCulture).PadLeft(5) & "% of " & If(fragmentos > 0, "~", "") &
                Tamaño(estimado) & " at " & velocidad.PadLeft(11) & " ETA " & resta.ToString("mm\:ss") & If(fragmentos > 0, " (frag " & piezas & "/" & fragmentos & ")", "")
        End If
        Console.WriteLine(linea)
    End Sub

End Module
