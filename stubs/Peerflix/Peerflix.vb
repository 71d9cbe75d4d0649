' Stand-in for Node.js running Peerflix (Archivos/NodeJS/node.exe on Archivos/Peerflix/app.js),
' which BriteNor runs on a torrent (a .torrent file or its address, or a magnet link) with -f, the
' folder to keep it in. Debian's aria2 fetches the torrent there, its largest file first in order;
' meanwhile that file is served over HTTP as it arrives, and Peerflix's lines are printed: the
' server's address, the file's full path (FULL_PATH_PELLAREL_OUTPUT://, as BriteNor's copy of
' app.js prints it) and how much has arrived. It runs until interrupted, as Peerflix does.
Imports System.Text.RegularExpressions

Module Peerflix

    ReadOnly Escape As Char = ChrW(27)
    Dim Archivo As String = "", Total As Long
    Dim Aria2 As Process

    Function Main(args As String()) As Integer
        AtenderInterrupcion()
        Dim torrent = "", carpeta = Path.Combine(Path.GetTempPath(), "peerflix")
        ' The first argument is the script.
        For i = 1 To args.Length - 1
            If (args(i) = "-f" OrElse args(i) = "--path") AndAlso i + 1 < args.Length Then
                carpeta = args(i + 1)
                i += 1
            ElseIf Not args(i).StartsWith("-") AndAlso torrent = "" Then
                torrent = args(i)
            End If
        Next
        carpeta = Path.GetFullPath(carpeta)
        Directory.CreateDirectory(carpeta)
        Try
            If torrent.StartsWith("magnet:") Then
                ' Only its metadata first, saved as a .torrent, to know its files.
                Aria2c("--bt-metadata-only=true --bt-save-metadata=true --quiet=true", carpeta, torrent).WaitForExit()
                torrent = New DirectoryInfo(carpeta).GetFiles("*.torrent").OrderBy(Function(f) f.LastWriteTime).Last().FullName
            ElseIf torrent.Contains("://") Then
                Dim copia = Path.Combine(carpeta, Path.GetFileName(New Uri(torrent).LocalPath))
                Using cliente As New Net.WebClient
                    cliente.DownloadFile(torrent, copia)
                End Using
                torrent = copia
            End If
            ' aria2c -S lists each file as "n|./path" and its length as "   |size (1,234)".
            Dim ruta = ""
            For Each linea In Aria2c("-S", carpeta, torrent).StandardOutput.ReadToEnd().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
                Dim entrada = Regex.Match(linea, "^\s*\d+\|(.+)$")
                If entrada.Success Then ruta = entrada.Groups(1).Value.Trim()
                Dim largo = Regex.Match(linea, "^\s*\|.*\(([\d,]+)\)")
                If largo.Success AndAlso ruta <> "" AndAlso Long.Parse(largo.Groups(1).Value.Replace(",", "")) > Total Then
                    Total = Long.Parse(largo.Groups(1).Value.Replace(",", ""))
                    Archivo = Path.GetFullPath(Path.Combine(carpeta, ruta))
                End If
            Next
            If Archivo = "" Then Throw New IOException("Invalid torrent: " & torrent)
        Catch ex As Exception When TypeOf ex Is Net.WebException OrElse TypeOf ex Is IOException OrElse TypeOf ex Is InvalidOperationException
            Console.WriteLine("Error: " & ex.Message)
            Return 1
        End Try

        Aria2 = Aria2c("--seed-time=0 --file-allocation=none --stream-piece-selector=inorder --quiet=true", carpeta, torrent)
        Console.WriteLine("FULL_PATH_PELLAREL_OUTPUT://" & Archivo)
        Dim informe As New Threading.Thread(AddressOf Informar) With {.IsBackground = True}
        Servir(Sub(direccion)
                   Console.WriteLine(Color("32", "open") & " " & Color("1", "vlc") & " " & Color("32", "and enter") & " " & Color("1", direccion) & " " & Color("32", "as the network address"))
                   informe.Start()
               End Sub, AddressOf ServirArchivo)
        Return 0
    End Function

    ''' <summary>Runs aria2c on the torrent, into the folder; it stops when this process ends.</summary>
    Function Aria2c(opciones As String, carpeta As String, torrent As String) As Process
        Dim argumentos = opciones & " --stop-with-process=" & Process.GetCurrentProcess().Id & " --dir=""" & carpeta & """ """ & torrent & """"
        Return Process.Start(New ProcessStartInfo("aria2c", argumentos) With {.UseShellExecute = False, .RedirectStandardOutput = True})
    End Function

    ''' <summary>Text in a terminal colour (or bold, "1"), as Peerflix's console library writes it.</summary>
    Function Color(codigo As String, texto As String) As String
        Return Escape & "[" & codigo & "m" & texto & Escape & "[" & If(codigo = "1", "22", "39") & "m"
    End Function

    ''' <summary>Each second, how much of the file has arrived, until aria2 is done.</summary>
    Sub Informar()
        Dim inicio = Date.Now
        Do
            Dim terminado = Aria2.HasExited
            Dim llegado = If(File.Exists(Archivo), New FileInfo(Archivo).Length, 0)
            ' Whoever started it may stop reading, as BriteNor does once the player has the address.
            Try
                Console.WriteLine(Color("33", "info") & " " & Color("32", "downloaded") & " " & Color("1", Tamaño(llegado)) & " (" & Math.Floor(llegado * 100.0 / Math.Max(Total, 1)) & "%) " &
                                  Color("32", "and uploaded ") & Color("1", "0B") & " " & Color("32", "in") & " " & Color("1", CInt((Date.Now - inicio).TotalSeconds) & "s") & " " &
                                  Color("32", "with") & " " & Color("1", "0") & " " & Color("32", "hotswaps"))
            Catch ex As IOException
                Exit Do
            End Try
            If terminado Then Exit Do
            Threading.Thread.Sleep(1000)
        Loop
    End Sub

    ''' <summary>Sends the file as it arrives, waiting for each part that has not arrived yet.</summary>
    Sub ServirArchivo(contexto As Net.HttpListenerContext)
        contexto.Response.ContentLength64 = Total
        While Not File.Exists(Archivo) AndAlso Not Aria2.HasExited
            Threading.Thread.Sleep(200)
        End While
        Dim enviado As Long = 0
        Dim bufer(65535) As Byte
        Using entrada As New FileStream(Archivo, FileMode.Open, FileAccess.Read, FileShare.ReadWrite Or FileShare.Delete)
            While enviado < Total
                Dim n = entrada.Read(bufer, 0, CInt(Math.Min(bufer.Length, Total - enviado)))
                If n = 0 Then
                    If Aria2.HasExited AndAlso entrada.Length <= enviado Then Exit While
                    Threading.Thread.Sleep(200)
                Else
                    contexto.Response.OutputStream.Write(bufer, 0, n)
                    enviado += n
                End If
            End While
        End Using
    End Sub

End Module
