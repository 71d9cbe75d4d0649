Imports System.Drawing
Imports System.Net
Imports System.Reflection
Imports BriteNor

''' <summary>
''' Browsing: folders, lists, search, favourites, anchors, tabs and history, logos, EPG and new
''' tasks, each from the click or key that starts it.
''' </summary>
Public Class NavegacionTests

    ''' <summary>
    ''' Three entries in two groups: the tests expect the groups in the order they first appear,
    ''' Noticias then Deportes, and not sorted. Only the first entry has a tvg-id and a logo, so
    ''' only it gets an EPG button. The accented title is what the full search matches from plain
    ''' "musica".
    ''' </summary>
    Const LISTA As String = "#EXTM3U" & vbLf &
        "#EXTINF:-1 tvg-id=""uno.tv"" tvg-logo=""uno.png"" group-title=""Noticias"",Canal Uno" & vbLf & "http://127.0.0.1:9/uno" & vbLf &
        "#EXTINF:-1 tvg-name=""Dos"" group-title=""Deportes"",Canal Dos" & vbLf & "http://127.0.0.1:9/dos" & vbLf &
        "#EXTINF:-1 group-title=""Noticias"",Música y más" & vbLf & "http://127.0.0.1:9/tres" & vbLf

    ''' <summary>
    ''' One left-button single click, shared by every helper that fakes a click on an item, a tab or
    ''' a button.
    ''' </summary>
    Shared ReadOnly Izquierdo As New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)
    ''' <summary>The moment the guides of a test are written around.</summary>
    ReadOnly Ahora As Date = Date.Now

    ''' <summary>A click on an item of the viewer, then the wait until the window is idle.</summary>
    Shared Sub Clic(ventana As Inicio, texto As String, Optional boton As MouseButtons = MouseButtons.Left)
        ' After the click, the wait lets the next assertion see the viewer as the click's handlers
        ' left it, not partway through.
        Programa.Clic(ventana, texto, boton)
        Programa.EsperarLibre(ventana)
    End Sub

    Shared Sub Abrir(ventana As Inicio, titulo As String, url As String)
        ventana.ItemLista_Fake_Click(titulo, url, Izquierdo)
        Programa.EsperarLibre(ventana)
    End Sub

    Shared Sub Boton(ventana As Inicio, boton As Control, Optional clic As MouseButtons = MouseButtons.Left)
        ' The control is passed as the sender, which is how category buttons and the ANCLAJE_
        ' anchor buttons in Panel3 are pressed; with the right button, the menu that opens takes
        ' its answer from Programa.Respuestas.
        ventana.Categoria_Clickeada(boton, New MouseEventArgs(clic, 1, 0, 0, 0))
        Programa.EsperarLibre(ventana)
    End Sub

    ''' <summary>Runs one of the window's private handlers, then waits until it is idle.</summary>
    Shared Sub Manejador(ventana As Inicio, nombre As String, ParamArray argumentos As Object())
        ' Both public and non-public instance methods are searched, so a handler is found whatever
        ' its access. A wrong name makes GetMethod return Nothing and the call fail. The arguments
        ' must match the handler's own parameters, usually sender and event args.
        GetType(Inicio).GetMethod(nombre, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(ventana, argumentos)
        Programa.EsperarLibre(ventana)
    End Sub

    Shared Sub Tecla(ventana As Inicio, teclas As Keys)
        ' The window is the sender, and combinations are built with Or, for example Keys.Control
        ' Or Keys.T for a new tab.
        Manejador(ventana, "Inicio_KeyUp", ventana, New KeyEventArgs(teclas))
    End Sub

    Shared Function Visibles(ventana As Inicio) As String()
        ' The controls are read in reverse collection order so their texts come out in the order
        ' the assertions list them. Hidden controls are dropped, which tells items the filter hid
        ' apart from the ones still shown.
        Return ventana.VisorListasPublico.Controls.Cast(Of Control).Reverse().Where(Function(c) c.Visible).Select(Function(c) c.Text).ToArray()
    End Function

    Shared Function Anclas(ventana As Inicio) As String()
        ' Anchors are found by their ANCLAJE_ name prefix and sorted ordinally, so the result does
        ' not depend on creation or file order. For example, "Mi tele" sorts before "Mis series"
        ' because a space comes before "s".
        Return ventana.Panel3.Controls.Cast(Of Control).Where(Function(c) c.Name.StartsWith("ANCLAJE_")).Select(Function(c) c.Text).OrderBy(Function(t) t, StringComparer.Ordinal).ToArray()
    End Function

    Shared Function Leer(carpeta As String, ruta As String) As String
        ' The path is relative to the app folder; a missing file throws instead of returning empty
        ' text.
        Return File.ReadAllText(Path.Combine(carpeta, ruta))
    End Function

    ''' <summary>An HTTP server on 127.0.0.1 that answers each path with its text; 404 otherwise.</summary>
    Shared Function Servidor(respuestas As Dictionary(Of String, Byte())) As String
        ' Binding to port 0 makes the system pick a free port. It is read and the probe is
        ' stopped, so HttpListener can take that port.
        Dim sonda As New Sockets.TcpListener(IPAddress.Loopback, 0)
        sonda.Start()
        Dim direccion = "http://127.0.0.1:" & CType(sonda.LocalEndpoint, IPEndPoint).Port
        sonda.Stop()
        Dim oyente As New HttpListener
        ' HttpListener only accepts prefixes that end in "/".
        oyente.Prefixes.Add(direccion & "/")
        oyente.Start()
        ' The thread is a background one, so it never keeps the test process alive. It serves one
        ' request at a time, forever.
        Dim hilo As New Threading.Thread(Sub()
                                             While True
                                                 Dim pedido = oyente.GetContext()
                                                 Dim cuerpo As Byte() = Nothing
                                                 ' The lock is shared with the tests, which swap or
                                                 ' clear the answers while the server runs. Lookup is
                                                 ' by AbsolutePath, so keys start with "/" and any
                                                 ' query string is ignored.
                                                 SyncLock respuestas
                                                     ' A path with no answer leaves cuerpo at Nothing,
                                                     ' which gives a 404 with an empty body.
                                                     If Not respuestas.TryGetValue(pedido.Request.Url.AbsolutePath, cuerpo) Then pedido.Response.StatusCode = 404
                                                 End SyncLock
                                                 If cuerpo IsNot Nothing Then pedido.Response.OutputStream.Write(cuerpo, 0, cuerpo.Length)
                                                 ' Closing the response sends it, so every request
                                                 ' gets exactly one answer.
                                                 pedido.Response.Close()
                                             End While
                                         End Sub) With {.IsBackground = True}
        hilo.Start()
        ' The address has no trailing slash, so callers append paths such as "/tv.m3u".
        Return direccion
    End Function

    Shared Function Texto(contenido As String) As Byte()
        ' GetBytes writes no byte-order mark, so the served text starts directly with "#EXTM3U" or
        ' "<?xml", and accented titles travel as UTF-8.
        Return System.Text.Encoding.UTF8.GetBytes(contenido)
    End Function

    Shared Function Png() As Byte()
        ' A blank 8×8 image is saved as PNG, which is enough for the app to load it as a logo.
        Using imagen As New Bitmap(8, 8), flujo As New MemoryStream
            imagen.Save(flujo, Imaging.ImageFormat.Png)
            Return flujo.ToArray()
        End Using
    End Function

    ''' <summary>
    ''' An XMLTV guide in local time, channel uno.tv named "Canal Uno". Each programme is
    ''' "channel title start stop", start and stop in minutes from now.
    ''' </summary>
    Function Guia(ParamArray programas As String()) As String
        ' The current local offset is used as the guide's zone, so the written times read the same
        ' as local clock time.
        Return GuiaEnZona(TimeZoneInfo.Local.GetUtcOffset(Ahora), programas)
    End Function

    ''' <summary>A guide whose times are written in the zone of the given offset.</summary>
    Function GuiaEnZona(desfase As TimeSpan, ParamArray programas As String()) As String
        ' Each time is shifted from local to the target zone: now plus the minutes, minus the
        ' local offset, plus desfase. With local +01:00, now 12:00, "-30" and desfase +05:30, that
        ' is 11:30 − 1:00 + 5:30 = 16:00, written as "…160000 +0530". The sign is added by hand
        ' because the TimeSpan "hhmm" format drops it. The minutes arrive as a string and are
        ' converted to a number implicitly.
        Dim hora = Function(minutos As String) (Ahora.AddMinutes(minutos) - TimeZoneInfo.Local.GetUtcOffset(Ahora) + desfase).ToString("yyyyMMddHHmm") & "00 " & If(desfase < TimeSpan.Zero, "-", "+") & desfase.ToString("hhmm")
        ' The only channel, uno.tv, is named "Canal Uno", so a list item can match it either by
        ' tvg-id or by a tvg-name equal to that display name.
        Dim xml = "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbLf & "<tv>" & vbLf & "<channel id=""uno.tv""><display-name>Canal Uno</display-name></channel>" & vbLf
        ' Each programme splits on single spaces into channel, title, start and stop, so titles
        ' cannot contain spaces. The description is "Sobre" plus the title.
        For Each p In programas.Select(Function(t) t.Split(" "c))
            xml &= "<programme start=""" & hora(p(2)) & """ stop=""" & hora(p(3)) & """ channel=""" & p(0) & """><title>" & p(1) & "</title><desc>Sobre " & p(1) & "</desc></programme>" & vbLf
        Next
        Return xml & "</tv>" & vbLf
    End Function

    Function Franja(desde As Integer, hasta As Integer) As String
        ' Formats the slot the viewer is expected to show, from the same Ahora the guide was
        ' written around. For example, with Ahora at 12:00, (-30, 30) gives "(11:30 - 12:30)".
        ' Seconds are dropped here just as they are in the guide's times.
        Return "(" & Ahora.AddMinutes(desde).ToString("HH:mm") & " - " & Ahora.AddMinutes(hasta).ToString("HH:mm") & ")"
    End Function

    ''' <summary>Clicks an item's EPG button and returns the guide it shows.</summary>
    Shared Function Epg(ventana As Inicio, item As String) As String
        ' Clearing first makes Dialogos(0) the message this click shows, which may appear only
        ' after the guide has been read.
        Programa.Dialogos.Clear()
        ' The item's first child control is its EPG button; items without an EPG id have no
        ' children.
        ventana.EPG_ADVICE_MouseUp(Programa.Item(ventana, item).Controls(0), Izquierdo)
        Programa.Esperar(Function() Programa.Dialogos.Count > 0)
        Programa.EsperarLibre(ventana)
        Return Programa.Dialogos(0)
    End Function

    <Fact>
    Public Sub UnaCarpeta_MuestraSubcarpetasListasYMedios_YUnaQueYaNoExisteLoAvisa()
        ' The folder holds a subfolder with only a text file, a list and a media file, to cover
        ' each kind the viewer shows.
        Dim carpeta = Programa.CarpetaInstalada()
        Programa.Escribir(carpeta, "Listas/Series/nota.txt", "")
        Programa.Escribir(carpeta, "Listas/tv.m3u", LISTA)
        Programa.Escribir(carpeta, "Listas/peli.mp4", "")
        Dim ventana = Programa.Arrancar(carpeta)

        Boton(ventana, ventana.Button3)
        ' Sorted because the display order is not under test; the list and the media file appear
        ' without their extensions.
        Assert.Equal({"Series", "peli", "tv"}, Programa.Items(ventana).OrderBy(Function(t) t, StringComparer.Ordinal))
        Assert.Equal("PELLAREL_FOLDER_BROWSE://Listas", ventana.Obtener_URL_Historial())
        Clic(ventana, "Series")
        ' Series holds only nota.txt, and the view is empty, so that file is not shown.
        Assert.Empty(Programa.Items(ventana))
        Assert.Equal("PELLAREL_FOLDER_BROWSE://Listas/Series", ventana.Obtener_URL_Historial())

        Boton(ventana, ventana.Button3)
        ' The folder is deleted after its item is on screen, so the click reaches a folder that no
        ' longer exists.
        Directory.Delete(Path.Combine(carpeta, "Listas/Series"), True)
        Clic(ventana, "Series")
        Assert.Equal({"La carpeta solicitada no existe", "¿Abrir otra carpeta?"}, Programa.Items(ventana))
        ventana.Close()
    End Sub

    <Fact>
    Public Sub UnaLista_MuestraPrimeroSusGrupos_YUnGrupoSusEntradasConLogoYEpg()
        Dim carpeta = Programa.CarpetaInstalada()
        Programa.Escribir(carpeta, "Listas/tv.m3u", LISTA)
        Dim ventana = Programa.Arrancar(carpeta)
        Boton(ventana, ventana.Button3)

        Clic(ventana, "tv")
        ' Opening a list with groups shows the groups first, in file order.
        Assert.Equal({"Noticias", "Deportes"}, Programa.Items(ventana))
        Clic(ventana, "Noticias")

        Assert.Equal({"Canal Uno", "Música y más"}, Programa.Items(ventana))
        Dim uno = Programa.Item(ventana, "Canal Uno")
        Assert.Equal("http://127.0.0.1:9/uno", ventana.Leer_TAG_Item(uno.Tag, "URL"))
        Assert.Equal("LOGO_EXTERNO://uno.png", ventana.Leer_TAG_Item(uno.Tag, "IMAGEN"))
        Assert.Equal("uno.tv", ventana.Leer_TAG_Item(uno.Tag, "IDENTIFICADOR_EPG"))
        ' Only Canal Uno has a tvg-id, so only it gets the single EPG child control.
        Assert.Single(uno.Controls)
        Assert.Empty(Programa.Item(ventana, "Música y más").Controls)
        Assert.Equal("PELLAREL_LIST_BROWSE://Listas/tv.m3u", ventana.Obtener_URL_Historial())
        ventana.Close()
    End Sub

    <Fact>
    Public Sub UnaListaRemota_SeDescargaPrimero_YUnaRespuestaQueNoEsM3uOfreceReintentar()
        ' The server first answers with HTML instead of a list, so the first download is rejected.
        Dim respuestas As New Dictionary(Of String, Byte()) From {{"/tv.m3u", Texto("<html>Mantenimiento</html>")}}
        Dim web = Servidor(respuestas)
        Dim ventana = Programa.Arrancar(Programa.CarpetaInstalada())
        Dim estados As New List(Of String)
        ' Every status text is recorded, because "Descargando lista" can be replaced before the
        ' test looks at the label.
        AddHandler ventana.toolstriplabel5.TextChanged, Sub() estados.Add(ventana.toolstriplabel5.Text)

        ' Ctrl+V asks for a source, and the queued answer is the remote list's URL.
        Programa.Respuestas.Enqueue(web & "/tv.m3u")
        Tecla(ventana, Keys.Control Or Keys.V)
        Assert.Equal("Abrir fuente: Escribe la URL o la ruta que quieres abrir.", Programa.Dialogos.Single())
        Assert.Equal({"Error al obtener la lista remota", "¿Reintentar?"}, Programa.Items(ventana))

        ' The body is swapped under the server's lock before retrying, so the retry receives a
        ' valid list.
        SyncLock respuestas
            respuestas("/tv.m3u") = Texto(LISTA)
        End SyncLock
        Clic(ventana, "¿Reintentar?")
        Assert.Equal({"Noticias", "Deportes"}, Programa.Items(ventana))
        Assert.Contains("Descargando lista", estados)
        ' The history keeps the whole http URL after the list prefix.
        Assert.Equal("PELLAREL_LIST_BROWSE://" & web & "/tv.m3u", ventana.Obtener_URL_Historial())
        ventana.Close()
    End Sub

    <Fact>
    Public Sub ElFiltro_OcultaLoQueNoCoincide_LaBarraSeFiltraConShiftEnter_YAltEnterBuscaEnTodaLaLista()
        Dim carpeta = Programa.CarpetaInstalada()
        Programa.Escribir(carpeta, "Listas/tv.m3u", LISTA)
        Dim ventana = Programa.Arrancar(carpeta)
        Abrir(ventana, "tv", "PELLAREL_LIST_BROWSE://Listas/tv.m3u")
        ventana.TextBox1.Enabled = True

        ' Upper-case "DEPORT" still matches "Deportes", and "cine" matches nothing, which shows
        ' the no-results placeholder.
        ventana.TextBox1.Text = "DEPORT"
        ventana.Button1.PerformClick()
        Assert.Equal({"Deportes"}, Visibles(ventana))
        ventana.TextBox1.Text = "cine"
        ventana.Button1.PerformClick()
        Assert.Equal({"No se encontraron resultados"}, Visibles(ventana))

        ' Shift+Enter filters the category bar instead of the viewer: of the four buttons, only
        ' Favoritos stays visible.
        ventana.TextBox1.Text = "favor"
        Manejador(ventana, "TextBox1_KeyDown", ventana.TextBox1, New KeyEventArgs(Keys.Enter Or Keys.Shift))
        Assert.Equal({"Favoritos"}, {ventana.Button8, ventana.Button3, ventana.Button9, ventana.Button4}.Where(Function(b) b.Visible).Select(Function(b) b.Text))

        ' Alt+Enter searches the whole list across groups; plain "musica" finds "Música y más",
        ' and the search is recorded in the history URL.
        ventana.TextBox1.Text = "musica"
        Manejador(ventana, "TextBox1_KeyDown", ventana.TextBox1, New KeyEventArgs(Keys.Enter Or Keys.Alt))
        Assert.Equal({"Música y más"}, Programa.Items(ventana))
        Assert.Equal("PELLAREL_LIST_BROWSE://Listas/tv.m3u[PELLAREL_LIST_SELECTED_FULLSEARCH]musica[/PELLAREL_LIST_SELECTED_FULLSEARCH]", ventana.Obtener_URL_Historial(False))
        ventana.Close()
    End Sub

    <Fact>
    Public Sub AgregarYQuitarDeFavoritos_CambiaSuArchivo_YLaCategoriaFavoritosLosMuestra()
        Dim carpeta = Programa.CarpetaInstalada()
        Programa.Escribir(carpeta, "Listas/tv.m3u", LISTA)
        Dim ventana = Programa.Arrancar(carpeta)
        ' The list opens straight into the Deportes group through the SELECTED_CATEGORY tag.
        Abrir(ventana, "Deportes", "PELLAREL_LIST_BROWSE://Listas/tv.m3u[PELLAREL_LIST_SELECTED_CATEGORY]Deportes[/PELLAREL_LIST_SELECTED_CATEGORY]")

        ' The menu answer is queued before the right-click that asks for it.
        Programa.Respuestas.Enqueue("Agregar a favoritos")
        Clic(ventana, "Canal Dos", MouseButtons.Right)
        ' The favourite is written with its attributes unchanged, but with CRLF between its lines,
        ' while the source list used LF.
        Assert.Contains("#EXTINF:-1 tvg-name=""Dos"" group-title=""Deportes"",Canal Dos" & vbCrLf & "http://127.0.0.1:9/dos", Leer(carpeta, "Archivos/Favoritos.m3u"))

        ' Favourites are shown grouped like any list, so Canal Dos appears under Deportes.
        Boton(ventana, ventana.Button4)
        Assert.Equal({"Deportes"}, Programa.Items(ventana))
        Clic(ventana, "Deportes")
        Assert.Equal({"Canal Dos"}, Programa.Items(ventana))
        Programa.Respuestas.Enqueue("Quitar de favoritos")
        Clic(ventana, "Canal Dos", MouseButtons.Right)

        ' The last menu offered removal, which appears in the dialog text between bars, for an
        ' item already in favourites.
        Assert.Contains("|Quitar de favoritos|", Programa.Dialogos.Last())
        Assert.DoesNotContain("Canal Dos", Leer(carpeta, "Archivos/Favoritos.m3u"))
        ventana.Close()
    End Sub

    <Fact>
    Public Sub LasAnclas_SeCreanDesdeLosMenus_AbrenSuDestino_SeConservanAlArrancar_YSeDesanclan()
        Dim carpeta = Programa.CarpetaInstalada()
        Programa.Escribir(carpeta, "Listas/tv.m3u", LISTA)
        Programa.Escribir(carpeta, "Listas/Series/peli.mp4", "")
        Dim ventana = Programa.Arrancar(carpeta)
        Boton(ventana, ventana.Button3)
        ' Each anchor needs two answers, in order: the menu option, then the anchor's name.
        Programa.Respuestas.Enqueue("Anclar a la barra de navegacion")
        Programa.Respuestas.Enqueue("Mis series")
        Clic(ventana, "Series", MouseButtons.Right)
        Clic(ventana, "tv")
        Programa.Respuestas.Enqueue("Anclar a la barra de navegacion")
        Programa.Respuestas.Enqueue("Mi tele")
        ' The open list is anchored through the list action button instead of an item's menu.
        Manejador(ventana, "LIST_ACTION_BUTTON_Click", ventana.LIST_ACTION_BUTTON, EventArgs.Empty)
        Assert.Equal({"Mi tele", "Mis series"}, Anclas(ventana))
        ventana.Close()

        ' Starting again on the same folder shows that anchors are read back from disk.
        ventana = Programa.Arrancar(carpeta)
        Assert.Equal({"Mi tele", "Mis series"}, Anclas(ventana))
        Boton(ventana, ventana.Panel3.Controls("ANCLAJE_Mis series"))
        Assert.Equal({"peli"}, Programa.Items(ventana))
        Boton(ventana, ventana.Panel3.Controls("ANCLAJE_Mi tele"))
        Assert.Equal({"Noticias", "Deportes"}, Programa.Items(ventana))
        Programa.Respuestas.Enqueue("Desanclar")
        Boton(ventana, ventana.Panel3.Controls("ANCLAJE_Mi tele"), MouseButtons.Right)

        Assert.Equal({"Mis series"}, Anclas(ventana))
        ' After unpinning, the file holds one line for each remaining anchor: its name and URL
        ' joined by the separator.
        Assert.Equal("Mis series[PELLAREL_SEPARADOR_URL_ANCLAJE]PELLAREL_FOLDER_BROWSE://Listas/Series", Leer(carpeta, "Archivos/Anclaje.PELLAREL").Trim())
        ventana.Close()
    End Sub

    <Fact>
    Public Sub CadaPestaña_TieneSuVisorYSuHistorial_QueSeRecorreHaciaAtras_YSeCierran()
        Dim carpeta = Programa.CarpetaInstalada()
        Programa.Escribir(carpeta, "Listas/tv.m3u", LISTA)
        Dim ventana = Programa.Arrancar(carpeta)
        ' Tabs are stored in Panel7 in reverse order, so index 0 is the first tab; with two tabs,
        ' pestaña(1) is collection item 0. The title is on each tab's first child.
        Dim pestaña = Function(i As Integer) ventana.Panel7.Controls(ventana.Panel7.Controls.Count - 1 - i).Controls(0)
        Abrir(ventana, "tv", "PELLAREL_LIST_BROWSE://Listas/tv.m3u")
        Clic(ventana, "Noticias")
        ' The tab title follows the opened group, and the test waits for it to change.
        Programa.Esperar(Function() pestaña(0).Text = "Noticias")
        Assert.True(ventana.TAB_HISTORY_BUTTON.Visible)

        Tecla(ventana, Keys.Control Or Keys.T)
        Assert.Equal("Nueva pestaña", pestaña(1).Text)
        Assert.Empty(Programa.Items(ventana))
        Boton(ventana, ventana.Button3)
        Assert.Equal({"tv"}, Programa.Items(ventana))
        ' After a single step in a new tab the history button is hidden, while the first tab, with
        ' steps behind it, showed it.
        Assert.False(ventana.TAB_HISTORY_BUTTON.Visible)

        ' Returning to the first tab brings back that tab's own view, the Noticias entries.
        Manejador(ventana, "PestañaClickeada", pestaña(0), Izquierdo)
        Assert.Equal({"Canal Uno", "Música y más"}, Programa.Items(ventana))
        Tecla(ventana, Keys.Alt Or Keys.Left)
        Assert.Equal({"Noticias", "Deportes"}, Programa.Items(ventana))
        ' The file is rewritten, so F5 must read it again and not reuse the earlier parse.
        Programa.Escribir(carpeta, "Listas/tv.m3u", "#EXTM3U" & vbLf & "#EXTINF:-1,Canal Nuevo" & vbLf & "http://127.0.0.1:9/nuevo" & vbLf)
        Tecla(ventana, Keys.F5)
        Assert.Equal({"Canal Nuevo"}, Programa.Items(ventana))
        ' Ctrl+H offers the tab's history, and the queued answer goes back to its first entry, the
        ' open-source page.
        Programa.Respuestas.Enqueue("0: Abrir fuente")
        Tecla(ventana, Keys.Control Or Keys.H)
        Assert.Equal("¿Donde volvemos?: 0: Abrir fuente", Programa.Dialogos.Last())
        Assert.Equal({"Abrir una carpeta", "Abrir una URL o un archivo"}, Programa.Items(ventana))

        Tecla(ventana, Keys.Control Or Keys.T)
        Programa.Respuestas.Enqueue("Cerrar pestañas a la derecha")
        ' Closing the tabs to the right of the first one leaves only the first.
        Manejador(ventana, "PestañaClickeada", pestaña(0), New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0))
        Assert.Equal(1, ventana.Panel7.Controls.Count)
        Tecla(ventana, Keys.Control Or Keys.T)
        ' Ctrl+W closes the newly added tab, and the first tab's view is shown again.
        Tecla(ventana, Keys.Control Or Keys.W)
        Assert.Equal(1, ventana.Panel7.Controls.Count)
        Assert.Equal({"Abrir una carpeta", "Abrir una URL o un archivo"}, Programa.Items(ventana))
        ventana.Close()
    End Sub

    <Fact>
    Public Sub LosLogos_DeLogosYDeHttp_AparecenEnSuItem_YLosDeHttpSeGuardanEnExternos()
        Dim carpeta = Programa.CarpetaInstalada()
        ' Only dos.png is served, so Uno's logo can only come from the Logos folder.
        Dim web = Servidor(New Dictionary(Of String, Byte()) From {{"/dos.png", Png()}})
        Programa.Escribir(carpeta, "Listas/tv.m3u", "#EXTM3U" & vbLf & "#EXTINF:-1 tvg-logo=""uno.png"",Uno" & vbLf & "http://127.0.0.1:9/1" & vbLf &
                          "#EXTINF:-1 tvg-logo=""" & web & "/dos.png"",Dos" & vbLf & "http://127.0.0.1:9/2" & vbLf & "#EXTINF:-1,Tres" & vbLf & "http://127.0.0.1:9/3" & vbLf)
        Directory.CreateDirectory(Path.Combine(carpeta, "Logos"))
        File.WriteAllBytes(Path.Combine(carpeta, "Logos/uno.png"), Png())
        Dim ventana = Programa.Arrancar(carpeta)

        Abrir(ventana, "tv", "PELLAREL_LIST_BROWSE://Listas/tv.m3u")
        ' The wait ends only when both the logo timer and the download worker are idle.
        Programa.Esperar(Function() Not ventana.Requisador_DescargaLogos.Enabled AndAlso Not ventana.BW_DescargaLogos.IsBusy)

        Assert.Equal({True, True, False}, {"Uno", "Dos", "Tres"}.Select(Function(t) CType(Programa.Item(ventana, t), Button).Image IsNot Nothing))
        ' The downloaded logo is saved once, named by the MD5 of its URL plus ".jpg".
        Assert.Equal(Inicio.GetMD5Hash(web & "/dos.png") & ".jpg", Path.GetFileName(Directory.GetFiles(Path.Combine(carpeta, "Logos/Externos")).Single()))
        ventana.Close()
    End Sub

    <Fact>
    Public Sub ElBotonEpg_DeUnaListaConUrlTvg_MuestraAhoraDespuesYMasTarde()
        ' There are five back-to-back hour-long programmes; only the current one and the next two
        ' should be shown, and the earlier and last ones should not.
        Dim respuestas As New Dictionary(Of String, Byte()) From {{"/guia.xml", Texto(Guia("uno.tv Anterior -90 -30", "uno.tv Noticiero -30 30", "uno.tv Futbol 30 90", "uno.tv Cine 90 150", "uno.tv Tarde 150 210"))}}
        Dim web = Servidor(respuestas)
        Dim carpeta = Programa.CarpetaInstalada()
        ' The item has no tvg-id; its tvg-name "Canal Uno" matches the channel's display name,
        ' which resolves to uno.tv.
        Programa.Escribir(carpeta, "Listas/tv.m3u", "#EXTM3U url-tvg=""" & web & "/guia.xml""" & vbLf & "#EXTINF:-1 tvg-name=""Canal Uno"",Uno" & vbLf & "http://127.0.0.1:9/1" & vbLf)
        Dim ventana = Programa.Arrancar(carpeta)
        Abrir(ventana, "tv", "PELLAREL_LIST_BROWSE://Listas/tv.m3u")

        Dim vista = Epg(ventana, "Uno")

        Assert.Equal("Visor EPG (uno.tv): " & vbCrLf & "Ahora: " & Franja(-30, 30) & vbCrLf & "Noticiero" & vbCrLf & "Sobre Noticiero" & vbCrLf & vbCrLf &
                     "Despues: " & Franja(30, 90) & vbCrLf & "Futbol" & vbCrLf & "Sobre Futbol" & vbCrLf & vbCrLf &
                     "Mas tarde: " & Franja(90, 150) & vbCrLf & "Cine" & vbCrLf & "Sobre Cine" & vbCrLf & vbCrLf, vista)
        ' The config maps the list to its guide URL, stamped with today's date in yyyyMMdd form.
        Assert.Equal("PELLAREL_LIST_BROWSE://Listas/tv.m3u=" & web & "/guia.xml[PELLAREL_EPG_UPDATE_DATE=" & Date.Now.ToString("yyyyMMdd") & "]", Leer(carpeta, "Archivos/EPG_Config.PELLAREL").Trim())
        ' Stamped today, the guide is read from its copy and not asked for again.
        SyncLock respuestas
            ' With no answers left, any new request would get a 404, so an equal view shows the
            ' stored copy was used.
            respuestas.Clear()
        End SyncLock
        Assert.Equal(vista, Epg(ventana, "Uno"))
        ventana.Close()
    End Sub

    <Fact>
    Public Sub UnaTareaNueva_DeUnSegundoArranqueODeSoltarUnArchivo_AbreLaLista()
        Dim carpeta = Programa.CarpetaInstalada()
        Programa.Escribir(carpeta, "Listas/tv.m3u", LISTA)
        Programa.Escribir(carpeta, "Listas/otra.m3u", "#EXTM3U" & vbLf & "#EXTINF:-1,Otra" & vbLf & "http://127.0.0.1:9/otra" & vbLf)
        Dim ventana = Programa.Arrancar(carpeta)

        ' A second launch is simulated by calling the application's StartupNextInstance handler
        ' with the list path as its command line.
        Dim aplicacion = Activator.CreateInstance(GetType(Inicio).Assembly.GetType("BriteNor.My.MyApplication"), True)
        aplicacion.GetType().GetMethod("MyApplication_StartupNextInstance", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(aplicacion,
            {aplicacion, New Microsoft.VisualBasic.ApplicationServices.StartupNextInstanceEventArgs(New ObjectModel.ReadOnlyCollection(Of String)({carpeta & "/Listas/tv.m3u"}), True)})
        ' The list opens asynchronously, so the test waits for its groups to appear.
        Programa.Esperar(Function() Programa.Items(ventana).SequenceEqual({"Noticias", "Deportes"}))

        Dim soltado As New DataObject(DataFormats.FileDrop, New String() {carpeta & "/Listas/otra.m3u"})
        ' Dropping a file is handled by the drop handler with a FileDrop payload.
        Manejador(ventana, "Inicio_DragDrop", ventana, New DragEventArgs(soltado, 0, 0, 0, DragDropEffects.Link, DragDropEffects.Link))
        Programa.Esperar(Function() Programa.Items(ventana).SequenceEqual({"Otra"}))

        Assert.Equal("PELLAREL_LIST_BROWSE://" & carpeta & "/Listas/otra.m3u", ventana.Obtener_URL_Historial())
        ' After both new tasks, the task file is no longer there.
        Assert.False(File.Exists(Path.Combine(carpeta, "Archivos/NEW_PELLAREL_TASK.PELLAREL")))
        ventana.Close()
    End Sub

    <Fact>
    Public Sub ElLectorDeListas_MezclaGruposYEntradasSueltas_YLaBusquedaCompletaIgnoraMayusculasAcentosYGrupos()
        Dim carpeta = Programa.CarpetaInstalada()
        ' There is a group title containing a comma, an entry with no group among grouped ones,
        ' and a last entry with no URL and no final line break.
        Programa.Escribir(carpeta, "Listas/cine.m3u", "#EXTM3U" & vbLf &
            "#EXTINF:-1 group-title=""Cine, series"",Película Uno" & vbLf & "http://127.0.0.1:9/1" & vbLf &
            "#EXTINF:-1 tvg-name=""Canal Suelto"",Suelto" & vbLf & "http://127.0.0.1:9/2" & vbLf &
            "#EXTINF:-1 group-title=""Otras"",Peli dos" & vbLf & "http://127.0.0.1:9/3" & vbLf &
            "#EXTINF:-1 group-title=""Otras"",Sin enlace")
        Dim ventana = Programa.Arrancar(carpeta)
        Dim lista = "PELLAREL_LIST_BROWSE://Listas/cine.m3u"

        Abrir(ventana, "cine", lista)
        ' Groups and the loose entry are mixed in file order, and a comma inside group-title does
        ' not split the group.
        Assert.Equal({"Cine, series", "Suelto", "Otras"}, Programa.Items(ventana))
        Assert.Equal("Canal Suelto", ventana.Leer_TAG_Item(Programa.Item(ventana, "Suelto").Tag, "IDENTIFICADOR_EPG"))
        Clic(ventana, "Cine, series")
        Assert.Equal({"Película Uno"}, Programa.Items(ventana))
        Abrir(ventana, "cine", lista & "[PELLAREL_LIST_SELECTED_FULLSEARCH]PELI[/PELLAREL_LIST_SELECTED_FULLSEARCH]")
        ' "PELI" matches across groups, ignoring case and the accent in "Película".
        Assert.Equal({"Película Uno", "Peli dos"}, Programa.Items(ventana))
        Abrir(ventana, "cine", lista & "[PELLAREL_LIST_SELECTED_FULLSEARCH]enlace[/PELLAREL_LIST_SELECTED_FULLSEARCH]")
        ' The entry with no URL is never listed, so searching its title finds nothing.
        Assert.Equal({"No se encontraron resultados"}, Programa.Items(ventana))
        ventana.Close()
    End Sub

    <Fact>
    Public Sub LaGuia_SigueDesdeElProgramaEnCurso_SeCortaEnUnHueco_YSinProgramaAhoraNoHayDatos()
        Dim carpeta = Programa.CarpetaInstalada()
        ' Futbol ends ten minutes before Cine starts, so the guide stops at that gap. dos.tv has
        ' only a past programme.
        Programa.Escribir(carpeta, "guia.xml", Guia("uno.tv Anterior -90 -30", "uno.tv Noticiero -30 30", "uno.tv Futbol 30 60", "uno.tv Cine 70 130", "dos.tv Pasado -90 -30"))
        Programa.Escribir(carpeta, "Listas/tv.m3u", "#EXTM3U url-tvg=""guia.xml""" & vbLf & "#EXTINF:-1 tvg-id=""uno.tv"",Uno" & vbLf & "http://127.0.0.1:9/1" & vbLf & "#EXTINF:-1 tvg-id=""dos.tv"",Dos" & vbLf & "http://127.0.0.1:9/2" & vbLf)
        Dim ventana = Programa.Arrancar(carpeta)
        Abrir(ventana, "tv", "PELLAREL_LIST_BROWSE://Listas/tv.m3u")

        Assert.Equal("Visor EPG (uno.tv): " & vbCrLf & "Ahora: " & Franja(-30, 30) & vbCrLf & "Noticiero" & vbCrLf & "Sobre Noticiero" & vbCrLf & vbCrLf &
                     "Despues: " & Franja(30, 60) & vbCrLf & "Futbol" & vbCrLf & "Sobre Futbol" & vbCrLf & vbCrLf, Epg(ventana, "Uno"))
        Assert.Equal("Visor EPG (dos.tv): Sin datos disponibles.", Epg(ventana, "Dos"))
        Dim esperada = "Visor EPG (uno.tv): " & vbCrLf & "Ahora: " & Franja(-30, 30) & vbCrLf & "Noticiero" & vbCrLf & "Sobre Noticiero" & vbCrLf & vbCrLf &
                       "Despues: " & Franja(30, 90) & vbCrLf & "Futbol" & vbCrLf & "Sobre Futbol" & vbCrLf & vbCrLf
        ' Times written in another zone, one with half hours, are shown in local time.
        Programa.Escribir(carpeta, "guia.xml", GuiaEnZona(New TimeSpan(5, 30, 0), "uno.tv Noticiero -30 30", "uno.tv Futbol 30 90"))
        ' The same programmes written at +05:30 must come out in the same local slots.
        Assert.Equal(esperada, Epg(ventana, "Uno"))
        ' Programmes written one right after the other, with no line between them.
        Programa.Escribir(carpeta, "guia.xml", Guia("uno.tv Noticiero -30 30", "uno.tv Futbol 30 90").Replace(vbLf, ""))
        Assert.Equal(esperada, Epg(ventana, "Uno"))
        ventana.Close()
    End Sub

    <Fact>
    Public Sub LosArchivosDeAnclajeYDeGuias_LeenLaFormaAntigua_DescartanLoMalFormado_YRespetanLaPrioridadDeLaGuiaDeLaLista()
        Dim carpeta = Programa.CarpetaInstalada()
        ' The lines cover the older "name=url" form, a malformed line, a new-form URL that itself
        ' contains "=", and a second "Nuevo" line. Only the first "Nuevo" is kept, as the Tag
        ' check shows.
        Programa.Escribir(carpeta, "Archivos/Anclaje.PELLAREL", "Viejo=PELLAREL_FOLDER_BROWSE://Listas" & vbCrLf & "Malo=a=b" & vbCrLf &
                          "Nuevo[PELLAREL_SEPARADOR_URL_ANCLAJE]PELLAREL_LIST_BROWSE://Listas/tv.m3u?a=b" & vbCrLf & "Nuevo[PELLAREL_SEPARADOR_URL_ANCLAJE]PELLAREL_NULL" & vbCrLf)
        Programa.Escribir(carpeta, "Listas/tv.m3u", "#EXTM3U url-tvg=""guia.xml""" & vbLf)
        Programa.Escribir(carpeta, "Archivos/EPG_Config.PELLAREL", "PELLAREL_LIST_BROWSE://Listas/tv.m3u=guia.xml[PELLAREL_EPG_UPDATE_DATE=20240101]" & vbCrLf)
        Dim ventana = Programa.Arrancar(carpeta)
        ' This reads the stored guide entry for the list, keyed by the list's address.
        Dim guia = Function() ventana.Leer_Settings("Archivos/EPG_Config.PELLAREL", "PELLAREL_LIST_BROWSE://Listas/tv.m3u")

        Assert.Equal({"Nuevo", "Viejo"}, Anclas(ventana))
        Assert.Equal("PELLAREL_LIST_BROWSE://Listas/tv.m3u?a=b", ventana.Panel3.Controls("ANCLAJE_Nuevo").Tag)
        Programa.Respuestas.Enqueue("Desanclar")
        Boton(ventana, ventana.Panel3.Controls("ANCLAJE_Viejo"), MouseButtons.Right)
        Assert.DoesNotContain("Viejo", Leer(carpeta, "Archivos/Anclaje.PELLAREL"))

        Abrir(ventana, "tv", "PELLAREL_LIST_BROWSE://Listas/tv.m3u")
        ' Opening the list with the same url-tvg keeps the stored entry and its stamp.
        Assert.Equal("guia.xml[PELLAREL_EPG_UPDATE_DATE=20240101]", guia())
        Programa.Escribir(carpeta, "Listas/tv.m3u", "#EXTM3U url-tvg=""otra.xml""" & vbLf)
        Tecla(ventana, Keys.F5)
        ' A changed url-tvg replaces the stored guide and resets its stamp to all zeros, forcing a
        ' fresh download.
        Assert.Equal("otra.xml[PELLAREL_EPG_UPDATE_DATE=00000000]", guia())
        ' With list-guide priority disabled, the list's url-tvg no longer overrides the stored
        ' guide.
        ventana.Escribir_Settings("Archivos/Opciones.PELLAREL", "PELLAREL_EPG_PRIORITIZE_EPG_EMBED_URL", "Deshabilitado")
        Programa.Escribir(carpeta, "Listas/tv.m3u", "#EXTM3U url-tvg=""guia.xml""" & vbLf)
        Tecla(ventana, Keys.F5)
        Assert.Equal("otra.xml[PELLAREL_EPG_UPDATE_DATE=00000000]", guia())
        ventana.Close()
    End Sub

End Class
