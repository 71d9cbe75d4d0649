Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Security.Cryptography
Imports BriteNor

''' <summary>
''' What the play and download tests share: an HTTP server on the loopback address with a media
''' file and HLS streams, an app folder with the stand-in components, and answers for the file and
''' folder dialogs (Mono's own forms).
''' </summary>
Public Class Medios

    ''' <summary>The paths to type in the next file or folder dialogs, in order.</summary>
    Public Shared ReadOnly Rutas As New Queue(Of String)
    Public Shared ReadOnly Video As Byte() = Aleatorio(1024 * 1024)
    Private Shared ReadOnly Datos As String = Programa.CarpetaNueva()
    Private Shared ReadOnly Puerto As Integer = Servir()
    Private Shared Contestador As Timer

    ''' <summary>The server's address of a file: video.mp4, live/master.m3u8 (audio only, 240p, 720p), live/240.m3u8, live/vivo.m3u8 (live).</summary>
    Public Shared Function Url(ruta As String) As String
        Return "http://127.0.0.1:" & Puerto & "/" & ruta
    End Function

    ''' <summary>An installed app folder whose components are the stand-ins, holding list Listas/Prueba.m3u with these items (name, URL).</summary>
    Public Shared Function Carpeta(ParamArray items As String()) As String
        Dim carpetaApp = Programa.CarpetaInstalada()
        Dim stubs = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/bin"))
        For Each componente In {"mpv/mpv.exe>MPV", "youtube-dl/youtube-dl.exe>MPV", "Streamlink/Python.exe>Python", "Peerflix/node.exe>NodeJS"}
            Dim partes = componente.Split(">"c)
            File.Copy(Path.Combine(stubs, partes(0)), Path.Combine(carpetaApp, "Archivos", partes(1), Path.GetFileName(partes(0))), True)
        Next
        Dim lista = "#EXTM3U" & vbLf
        For i = 0 To items.Length - 1 Step 2
            lista &= "#EXTINF:-1," & items(i) & vbLf & items(i + 1) & vbLf
        Next
        Programa.Escribir(carpetaApp, "Listas/Prueba.m3u", lista)
        Return carpetaApp
    End Function

    ''' <summary>Starts the window over the folder and opens Listas/Prueba.m3u, answering file dialogs from Rutas.</summary>
    Public Shared Function Arrancar(carpetaApp As String) As Inicio
        If Contestador Is Nothing Then
            Contestador = New Timer With {.Interval = 50}
            AddHandler Contestador.Tick, AddressOf Contestar
        End If
        Contestador.Start()
        Rutas.Clear()
        Global.BriteNor.My.MyProject.Forms.Descargas.ListView1.Items.Clear()
        Dim ventana = Programa.Arrancar(carpetaApp)
        ventana.ItemLista_Fake_Click("Prueba", "PELLAREL_LIST_BROWSE://Listas/Prueba.m3u", New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
        Programa.EsperarLibre(ventana)
        Return ventana
    End Function

    ''' <summary>The player BriteNor started last, once it runs and the status bar says it is loading.</summary>
    Public Shared Function Reproductor(ventana As Inicio) As Process
        Programa.Esperar(Function() ventana.toolstriplabel5.Text = "Cargando reproductor" AndAlso Vivo(CType(Programa.Campo(ventana, "MPV_Player"), Process)))
        Return CType(Programa.Campo(ventana, "MPV_Player"), Process)
    End Function

    Private Shared Function Vivo(proceso As Process) As Boolean
        Try
            Return Not proceso.HasExited
        Catch ex As InvalidOperationException
            ' Not started yet.
            Return False
        End Try
    End Function

    ''' <summary>Ends a process started by a test, and waits until BriteNor is free again.</summary>
    Public Shared Sub Terminar(ventana As Inicio, ParamArray procesos As Process())
        For Each proceso In procesos
            If Not proceso.HasExited Then proceso.Kill()
        Next
        Programa.EsperarLibre(ventana)
    End Sub

    ''' <summary>The row of the downloads window with this PID, or this text in a column: name, state, file.</summary>
    Public Shared Function Fila(clave As String) As String()
        For Each item As ListViewItem In Global.BriteNor.My.MyProject.Forms.Descargas.ListView1.Items
            Dim columnas = item.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text).ToArray()
            If item.Name = clave OrElse columnas.Contains(clave) Then Return columnas
        Next
        Return {"", "", ""}
    End Function

    ''' <summary>Makes a made-up item the last one clicked, whose URL the launchers and output handlers read.</summary>
    Public Shared Function Item(ventana As Inicio, titulo As String, direccion As String) As Button
        Dim boton As New Button With {.Text = titulo, .Tag = New ListBox}
        ventana.Agregar_TAG_Item(boton.Tag, "URL", direccion)
        GetType(Inicio).GetField("ultimo_item_lista_clickeado", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(ventana, boton)
        Return boton
    End Function

    ''' <summary>A running process (sleep) that the output handlers take for the program named.</summary>
    Public Shared Function Dormido(nombre As String, argumentos As String) As Process
        Dim proceso = Process.Start(New ProcessStartInfo("sleep", "60") With {.UseShellExecute = False})
        proceso.StartInfo.FileName = nombre
        proceso.StartInfo.Arguments = argumentos
        Return proceso
    End Function

    ''' <summary>A line of output, as a process's output event hands it on.</summary>
    Public Shared Function Linea(texto As String) As DataReceivedEventArgs
        Return CType(GetType(DataReceivedEventArgs).GetConstructor(BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {GetType(String)}, Nothing).Invoke({texto}), DataReceivedEventArgs)
    End Function

    ''' <summary>A one-file torrent of the video whose only source is the server (a web seed).</summary>
    Public Shared Function Torrent() As String
        Dim piezas As New List(Of Byte)
        Using sha = SHA1.Create()
            For inicio = 0 To Video.Length - 1 Step 262144
                piezas.AddRange(sha.ComputeHash(Video, inicio, Math.Min(262144, Video.Length - inicio)))
            Next
        End Using
        Dim info = "d6:lengthi" & Video.Length & "e4:name9:video.mp412:piece lengthi262144e6:pieces" & piezas.Count & ":"
        Dim contenido = Text.Encoding.ASCII.GetBytes("d4:info" & info).Concat(piezas).Concat(Text.Encoding.ASCII.GetBytes("e8:url-list" & Url("video.mp4").Length & ":" & Url("video.mp4") & "e")).ToArray()
        Dim ruta = Path.Combine(Programa.CarpetaNueva(), "video.torrent")
        File.WriteAllBytes(ruta, contenido)
        Return ruta
    End Function

    Private Shared Function Aleatorio(largo As Integer) As Byte()
        Dim bytes(largo - 1) As Byte
        Call New Random(5).NextBytes(bytes)
        Return bytes
    End Function

    Private Shared Function Servir() As Integer
        File.WriteAllBytes(Path.Combine(Datos, "video.mp4"), Video)
        Directory.CreateDirectory(Path.Combine(Datos, "live"))
        Dim lista = "#EXTM3U" & vbLf & "#EXT-X-TARGETDURATION:1" & vbLf
        For i = 0 To 2
            File.WriteAllBytes(Path.Combine(Datos, "live/" & i & ".ts"), Aleatorio(100000))
            lista &= "#EXTINF:1," & vbLf & i & ".ts" & vbLf
        Next
        File.WriteAllText(Path.Combine(Datos, "live/vivo.m3u8"), lista)
        File.WriteAllText(Path.Combine(Datos, "live/240.m3u8"), lista & "#EXT-X-ENDLIST" & vbLf)
        File.WriteAllText(Path.Combine(Datos, "live/720.m3u8"), lista & "#EXT-X-ENDLIST" & vbLf)
        File.WriteAllText(Path.Combine(Datos, "live/master.m3u8"), "#EXTM3U" & vbLf &
            "#EXT-X-STREAM-INF:BANDWIDTH=64000,CODECS=""mp4a.40.2""" & vbLf & "240.m3u8" & vbLf &
            "#EXT-X-STREAM-INF:BANDWIDTH=240000,RESOLUTION=426x240,CODECS=""avc1.42c00d,mp4a.40.2""" & vbLf & "240.m3u8" & vbLf &
            "#EXT-X-STREAM-INF:BANDWIDTH=2400000,RESOLUTION=1280x720,CODECS=""avc1.4d401f""" & vbLf & "720.m3u8" & vbLf)
        Dim libre As New TcpListener(IPAddress.Loopback, 0)
        libre.Start()
        Dim puertoLibre = CType(libre.LocalEndpoint, IPEndPoint).Port
        libre.Stop()
        Dim oyente As New HttpListener
        oyente.Prefixes.Add("http://127.0.0.1:" & puertoLibre & "/")
        oyente.Start()
        Task.Run(Sub()
                     Do
                         Dim contexto = oyente.GetContext()
                         Task.Run(Sub() Responder(contexto))
                     Loop
                 End Sub)
        Return puertoLibre
    End Function

    Private Shared Sub Responder(contexto As HttpListenerContext)
        Try
            Dim archivo = Path.Combine(Datos, contexto.Request.Url.AbsolutePath.TrimStart("/"c))
            If File.Exists(archivo) Then
                Dim bytes = File.ReadAllBytes(archivo)
                contexto.Response.ContentLength64 = bytes.Length
                contexto.Response.OutputStream.Write(bytes, 0, bytes.Length)
            Else
                contexto.Response.StatusCode = 404
            End If
            contexto.Response.Close()
        Catch ex As Exception
            contexto.Response.Abort()
        End Try
    End Sub

    ''' <summary>Types the next path in Mono's file or folder dialog and accepts it, on the dialog's own thread.</summary>
    Private Shared Sub Contestar(sender As Object, e As EventArgs)
        For Each ventana In Application.OpenForms.Cast(Of Form).ToList()
            Dim campo = ventana.GetType().GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance)
            If campo Is Nothing OrElse Rutas.Count = 0 OrElse Not ventana.Visible OrElse ventana.Tag IsNot Nothing Then Continue For
            Dim dialogo = campo.GetValue(ventana)
            Dim ruta = Rutas.Dequeue()
            ventana.Tag = ruta
            ventana.BeginInvoke(Sub()
                                    If TypeOf dialogo Is FolderBrowserDialog Then
                                        CType(dialogo, FolderBrowserDialog).SelectedPath = ruta
                                        Invocar(dialogo, "OnClickOKButton")
                                    Else
                                        CType(GetType(FileDialog).GetField("fileNameComboBox", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dialogo), ComboBox).Text = ruta
                                        Invocar(dialogo, "OnClickOpenSaveButton")
                                    End If
                                End Sub)
        Next
    End Sub

    Private Shared Sub Invocar(objeto As Object, metodo As String)
        Dim tipo = If(TypeOf objeto Is FileDialog, GetType(FileDialog), objeto.GetType())
        tipo.GetMethod(metodo, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(objeto, {objeto, EventArgs.Empty})
    End Sub

End Class
