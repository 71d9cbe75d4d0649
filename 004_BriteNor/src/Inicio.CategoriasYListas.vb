Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions

Partial Public Class Inicio
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Plugin.exe, else Plugin.dll, of the plugin that BW_Plugins runs next.
    ''' </summary>
    Dim PLUGIN_ACTIVO_RUTA As String = ""

    ''' <summary>
    ''' The category buttons of the navigation bar and the resource list each one shows.
    ''' </summary>
    ReadOnly CATEGORIAS_BARRA_NAVEGACION As New Dictionary(Of String, String) From {
        {"Button8", "Categoria_AbrirFuente"}, {"Button3", ""}, {"Button9", ""}, {"Button4", ""},
        {"Button2", "Categoria_Ayuda"}, {"Button7", "Categoria_Opciones"}, {"Button6", "Categoria_Acerca"}}

    <DllImport("user32.dll")>
    Private Shared Function ShowScrollBar(hWnd As IntPtr, wBar As Integer, bShow As Boolean) As Boolean
    End Function

    ''' <summary>
    ''' MouseUp of the navigation bar's buttons. A left click opens a category, remembered as the last
    ''' one visited, or the target of an anchored button; a right click on an anchored button offers
    ''' to take it off the bar.
    ''' </summary>
    Sub Categoria_Clickeada(sender As Object, e As MouseEventArgs)
        Dim Boton As Control = sender
        If e.Button = MouseButtons.Left Then
            If Boton.Name.StartsWith("ANCLAJE_") Then
                ItemLista_Fake_Click(Boton.Text, Boton.Tag, e)
            ElseIf CATEGORIAS_BARRA_NAVEGACION.ContainsKey(Boton.Name) Then
                Escribir_Settings("Archivos/Opciones.PELLAREL", "ULTIMA_CATEGORIA_VISITADA", Boton.Text)
                ItemLista_Fake_Click(Boton.Text, "PELLAREL_CATEGORY_BROWSE://" & Boton.Name, e)
            End If
        ElseIf e.Button = MouseButtons.Right And Boton.Name.StartsWith("ANCLAJE_") Then
            If MenuAccionesSimples.AbrirInputBox(Boton.Text, "Desanclar", "", Me) = "Desanclar" Then DesarchivarItemBarraNavegacion(Boton.Text, Boton.Tag)
        End If
    End Sub

    ''' <summary>
    ''' Acts as a click on an item that is not in the viewer, made of a title and a URL.
    ''' </summary>
    Sub ItemLista_Fake_Click(titulo As String, url As String, e As MouseEventArgs)
        Dim Item_Falso As New Button
        Item_Falso.Text = titulo
        Item_Falso.Tag = New ListBox
        Agregar_TAG_Item(Item_Falso.Tag, "URL", url)
        Item_Lista_Actual_MouseUp(Item_Falso, e)
    End Sub

    ''' <summary>
    ''' MouseUp of every item. Nothing happens while a task runs. A left click acts on the item's
    ''' URL; a right click offers the actions that fit it.
    ''' </summary>
    Sub Item_Lista_Actual_MouseUp(sender As Object, e As MouseEventArgs)
        If reproductor_esta_cargando Or Descargador_HTML.IsBusy Or BW_CargarCodigo_Lista.IsBusy Then Exit Sub
        ultimo_item_lista_clickeado = sender
        Dim URL As String = Leer_TAG_Item(sender.Tag, "URL")
        Dim Titulo As String = sender.Text
        If e.Button = MouseButtons.Right Then
            Menu_Item_Lista_Actual(sender, URL)
            Exit Sub
        End If
        If e.Button <> MouseButtons.Left Or URL = "PELLAREL_NULL" Then Exit Sub
        Dim URL_Limpia As String = Limpiar_Manejo_Interno_De_String(URL)
        If URL.StartsWith("PELLAREL_MSGBOX://") Then
            MsgBox_Custom.AbrirMsgBox(Titulo, URL.Remove(0, "PELLAREL_MSGBOX://".Length), Me)
        ElseIf URL.StartsWith("PELLAREL_CATEGORY_BROWSE://") Then
            Abrir_Categoria(Titulo, URL)
        ElseIf URL.StartsWith("PELLAREL_SETTING://") Then
            Cambiar_Opcion(Titulo, URL)
        ElseIf URL = "PELLAREL_OPEN_SOURCE://localfolder" Then
            If FolderBrowserDialog1.ShowDialog(Me) = DialogResult.OK Then Buscar_CarpetasyArchivos_A_VisordeListas(FolderBrowserDialog1.SelectedPath)
        ElseIf URL = "PELLAREL_OPEN_SOURCE://url" Then
            Dim Fuente As String = InputBox_General_Custom.AbrirInputBox("Abrir fuente", "Escribe la URL o la ruta que quieres abrir.", Clipboard.GetText(), Me)
            If Not String.IsNullOrEmpty(Fuente) Then AdministrarTareaComandoPELLAREL(Fuente)
        ElseIf URL.StartsWith("PELLAREL_FOLDER_BROWSE://") Then
            Buscar_CarpetasyArchivos_A_VisordeListas(URL.Remove(0, "PELLAREL_FOLDER_BROWSE://".Length))
        ElseIf URL.StartsWith("PELLAREL_LIST_BROWSE://") Then
            Abrir_Lista(Titulo, URL)
        ElseIf URL.StartsWith("PELLAREL_PLUGIN_") Then
            Ejecutar_Plugin(URL)
        ElseIf URL_Limpia.ToLower.EndsWith(".torrent") Or URL_Limpia.StartsWith("magnet:") Then
            LanzarPeerflix(Titulo, URL_Limpia, URL.StartsWith("DOWNLOAD_DIRECT://"))
        ElseIf Not BW_TRANSISTOR_REPRODUCCION_LS_YTDL.IsBusy Then
            toolstrip3.Visible = True
            reproductor_esta_cargando = True
            BW_TRANSISTOR_REPRODUCCION_LS_YTDL.RunWorkerAsync()
        End If
    End Sub

    ''' <summary>
    ''' Opens a category of the navigation bar, or a list held in the program's resources. Its
    ''' category and full-search markers (a group of the favourites) go to the viewer's tag.
    ''' </summary>
    Sub Abrir_Categoria(Titulo As String, URL As String)
        Dim Categoria As String = URL.Remove(0, "PELLAREL_CATEGORY_BROWSE://".Length)
        If Categoria = "Button3" Then
            Buscar_CarpetasyArchivos_A_VisordeListas("Listas")
            Exit Sub
        End If
        Agregar_TAG_Item(VisorListasPublico.Tag, "CATEGORIA_LISTA_ACTUAL_SELECCIONADA", Extraer_Marcador(Categoria, "PELLAREL_LIST_SELECTED_CATEGORY"))
        Agregar_TAG_Item(VisorListasPublico.Tag, "FULLSEARCH_LISTA_ACTUAL_SELECCIONADA", Extraer_Marcador(Categoria, "PELLAREL_LIST_SELECTED_FULLSEARCH"))
        Agregar_TAG_Item(VisorListasPublico.Tag, "ULTIMA_LINEA_INDEXADA", 0)
        Agregar_Al_Historial(Titulo, URL)
        If Categoria = "Button9" Then
            toolstrip3.Visible = True
            toolstriplabel5.Text = "Cargando Plugins"
            reproductor_esta_cargando = True
            VisorListasPublico.Controls.Clear()
            BW_Plugins.RunWorkerAsync("LISTAR_PLUGINS")
        ElseIf Categoria = "Button4" Then
            BW_CargarCodigo_Lista.RunWorkerAsync("Archivos/Favoritos.m3u")
        Else
            If CATEGORIAS_BARRA_NAVEGACION.ContainsKey(Categoria) Then Categoria = CATEGORIAS_BARRA_NAVEGACION(Categoria)
            ' The lists show the version read at start and, in [PELLAREL_SETTING=NAME], a setting's value.
            Dim Lista As String = My.Resources.ResourceManager.GetString(Categoria).Replace("[PELLAREL_VERSION]", version_compilacion)
            Lista = Regex.Replace(Lista, "\[PELLAREL_SETTING=(\w+)\]", Function(Ajuste) Leer_Settings("Archivos/Opciones.PELLAREL", Ajuste.Groups(1).Value))
            File.WriteAllText(Obtener_PELLAREL_TMP_LIST_ACTUAL(), Lista, Encoding.UTF8)
            BW_CargarCodigo_Lista.RunWorkerAsync(Obtener_PELLAREL_TMP_LIST_ACTUAL())
        End If
    End Sub

    ''' <summary>
    ''' A setting of the Options lists, "PELLAREL_SETTING://NAME=value|value|...": offers its values,
    ''' stores the one chosen and applies it at once where the program has a method for it; the
    ''' rest is read at the next play or start. "Elegir archivo" and "Elegir color" ask for a file
    ''' or a colour instead. The list is shown again with the new value.
    ''' </summary>
    Sub Cambiar_Opcion(Titulo As String, URL As String)
        On Error Resume Next
        Dim Nombre As String = URL.Remove(0, "PELLAREL_SETTING://".Length)
        Dim Valores As String = Nombre.Remove(0, Nombre.IndexOf("=") + 1)
        Nombre = Nombre.Remove(Nombre.IndexOf("="))
        Dim Valor As String = MenuAccionesSimples.AbrirInputBox(Titulo, Valores.Replace("|", vbCrLf), Leer_Settings("Archivos/Opciones.PELLAREL", Nombre), Me)
        If Valor = "Elegir archivo" Then
            Valor = If(OpenFileDialog1.ShowDialog(Me) = DialogResult.OK, OpenFileDialog1.FileName, "")
        ElseIf Valor = "Elegir color" Then
            Dim Selector As New ColorDialog
            Valor = If(Selector.ShowDialog(Me) = DialogResult.OK, "PELLAREL_CUSTOM_COLOR_" & Selector.Color.ToArgb, "")
        End If
        If Valor = "" Then Exit Sub
        Escribir_Settings("Archivos/Opciones.PELLAREL", Nombre, Valor)
        Select Case Nombre
            Case "PELLAREL_APP_COLOR", "PELLAREL_BACKGROUND_IMAGE", "PELLAREL_BACKGROUND_IMAGE_LAYOUT"
                ' As at start: the list viewer takes the colour back from the window.
                Cambiar_Color_Aplicacion(Leer_Settings("Archivos/Opciones.PELLAREL", "PELLAREL_APP_COLOR"))
                Actualizar_BackgroundImageLayout_VisorListasPublico()
                Actualizar_BackgroundImage_VisorListasPublico()
            Case "PELLAREL_GENERIC_ICONS_COLOR"
                MANEJAR_COLOR_ICONOS_GENERICOS_BYSETTINGS(Valor)
            Case "ITEM_SIZE"
                Definir_Tamaño_Items()
            Case "ITEM_STYLE"
                Definir_Estilo_Items()
            Case "PELLAREL_CAMBIAR_INDICADOR_CARGA"
                RevisarHolidays()
            Case "PELLAREL_ANIMAR_INDICADOR_CARGA"
                Actualizar_AnimarIndicadorCarga()
            Case "PELLAREL_ESTADO_INICIAL"
                WindowState = If(Valor = "Maximizado", FormWindowState.Maximized, FormWindowState.Normal)
            Case "EJECUTAR_AL_INICIO"
                ManejarInicioWindowsBriteNor()
        End Select
        ItemLista_Fake_Click(Obtener_Nombre_Historial(), Obtener_URL_Historial(), New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
    End Sub

    ''' <summary>
    ''' Takes the value between a marker and its closing tag out of the text. "" when it has none.
    ''' </summary>
    Function Extraer_Marcador(ByRef Texto As String, Marcador As String) As String
        If Not Texto.Contains("[" & Marcador & "]") Then Return ""
        Dim Valor As String = Texto.Remove(0, Texto.IndexOf("[" & Marcador & "]") + Marcador.Length + 2)
        Valor = Valor.Remove(Valor.IndexOf("[/" & Marcador & "]"))
        Texto = Texto.Replace("[" & Marcador & "]" & Valor & "[/" & Marcador & "]", "")
        Return Valor
    End Function

    ''' <summary>
    ''' Opens an M3U list, local or remote. Its category and full-search markers go to the viewer's
    ''' tag, where the list reader finds them.
    ''' </summary>
    Sub Abrir_Lista(Titulo As String, URL As String)
        Dim Ruta As String = URL.Remove(0, "PELLAREL_LIST_BROWSE://".Length)
        Agregar_TAG_Item(VisorListasPublico.Tag, "CATEGORIA_LISTA_ACTUAL_SELECCIONADA", Extraer_Marcador(Ruta, "PELLAREL_LIST_SELECTED_CATEGORY"))
        Agregar_TAG_Item(VisorListasPublico.Tag, "FULLSEARCH_LISTA_ACTUAL_SELECCIONADA", Extraer_Marcador(Ruta, "PELLAREL_LIST_SELECTED_FULLSEARCH"))
        Agregar_TAG_Item(VisorListasPublico.Tag, "ULTIMA_LINEA_INDEXADA", 0)
        Agregar_Al_Historial(Titulo, URL)
        If Ruta.ToLower.StartsWith("http://") Or Ruta.ToLower.StartsWith("https://") Then
            toolstrip3.Visible = True
            toolstriplabel5.Text = "Descargando lista"
            Descargador_HTML_CONTENIDO_A_TRATAR = "PELLAREL_DOWNLOAD_LIST://" & Ruta
            Descargador_HTML.DownloadFileAsync(New Uri(Ruta), Obtener_PELLAREL_TMP_LIST_ACTUAL())
        Else
            BW_CargarCodigo_Lista.RunWorkerAsync(Ruta)
        End If
    End Sub

    ''' <summary>
    ''' Runs "PELLAREL_PLUGIN_NAME://action" through BW_Plugins.
    ''' </summary>
    Sub Ejecutar_Plugin(URL As String)
        If BW_Plugins.IsBusy Then Exit Sub
        Dim Nombre As String = URL.Remove(0, "PELLAREL_PLUGIN_".Length)
        Dim Accion As String = Nombre.Remove(0, Nombre.IndexOf("://") + "://".Length)
        Nombre = Nombre.Remove(Nombre.IndexOf("://"))
        PLUGIN_ACTIVO_RUTA = url_trabajo_app & "/Plugins/" & Nombre & "/Plugin.exe"
        If Not File.Exists(PLUGIN_ACTIVO_RUTA) Then PLUGIN_ACTIVO_RUTA = url_trabajo_app & "/Plugins/" & Nombre & "/Plugin.dll"
        toolstrip3.Visible = True
        toolstriplabel5.Text = "Cargando Plugin"
        reproductor_esta_cargando = True
        BW_Plugins.RunWorkerAsync(Accion)
    End Sub

    ''' <summary>
    ''' The right-click menu of an item: the actions that fit its URL, then the item's own entries,
    ''' written "[CONTEXTUAL text]url[/CONTEXTUAL]".
    ''' </summary>
    Sub Menu_Item_Lista_Actual(Item As Object, URL As String)
        Dim Titulo As String = Item.Text
        Dim Contextuales As New Dictionary(Of String, String)
        For Each Entrada As Match In Regex.Matches(Leer_TAG_Item(Item.Tag, "CONTEXT_MENU") & URL, "\[CONTEXTUAL (.*?)\](.*?)\[/CONTEXTUAL\]")
            Contextuales(Entrada.Groups(1).Value) = Entrada.Groups(2).Value
        Next
        URL = Regex.Replace(URL, "\[CONTEXTUAL .*?\].*?\[/CONTEXTUAL\]", "")
        Dim Codigo_M3U As String = Leer_TAG_Item(Item.Tag, "CODIGO_M3U")
        Dim Acciones As New List(Of String)
        If URL <> "PELLAREL_NULL" And Not URL.StartsWith("PELLAREL_MSGBOX://") And URL <> "" Then
            If URL.StartsWith("PELLAREL_") Then
                Acciones.Add(If(URL = Obtener_URL_Historial(False), "Recargar", "Abrir"))
            Else
                Acciones.AddRange({"Reproducir", "Descargar", "Descargar con Streamlink", "Descargar con YouTube-DL"})
            End If
            If Not String.IsNullOrEmpty(Codigo_M3U) Then
                Acciones.Add(If(LeerSiExiste("Archivos/Favoritos.m3u").Contains(Codigo_M3U), "Quitar de favoritos", "Agregar a favoritos"))
            End If
            Acciones.Add("Anclar a la barra de navegacion")
            Acciones.Add("Copiar URL")
            If URL.StartsWith("PELLAREL_PLUGIN_") Then
                Acciones.Add("Acciones avanzadas")
                If URL.EndsWith("://INICIO://SAFE") Then Acciones.Add("Desinstalar plugin")
            End If
        End If
        Acciones.AddRange(Contextuales.Keys)
        If Acciones.Count = 0 Then Exit Sub
        Dim Accion As String = MenuAccionesSimples.AbrirInputBox(Titulo, String.Join(vbCrLf, Acciones), "", Me)
        Dim Clic_Izquierdo As New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)
        Select Case Accion
            Case ""
            Case "Recargar", "Abrir"
                ItemLista_Fake_Click(Titulo, URL, Clic_Izquierdo)
            Case "Reproducir"
                Item_Lista_Actual_MouseUp(Item, Clic_Izquierdo)
            Case "Descargar"
                ItemLista_Fake_Click(Titulo, "DOWNLOAD_DIRECT://" & URL, Clic_Izquierdo)
            Case "Descargar con Streamlink"
                ItemLista_Fake_Click(Titulo, "LS_DOWNLOAD://" & URL, Clic_Izquierdo)
            Case "Descargar con YouTube-DL"
                ItemLista_Fake_Click(Titulo, "YTDL_DOWNLOAD://" & URL, Clic_Izquierdo)
            Case "Agregar a favoritos"
                Agregar_A_Favoritos(Codigo_M3U)
            Case "Quitar de favoritos"
                Quitar_De_Favoritos(Codigo_M3U)
            Case "Anclar a la barra de navegacion"
                ArchivarItemBarraNavegacion(Titulo, URL)
            Case "Copiar URL"
                Clipboard.SetText(URL)
            Case "Acciones avanzadas"
                ACCIONES_AVANZADAS_PLUGIN = True
                ItemLista_Fake_Click(Titulo, URL, Clic_Izquierdo)
            Case "Desinstalar plugin"
                Desinstalar_Plugin(URL)
            Case Else
                ItemLista_Fake_Click(Accion, Contextuales(Accion), Clic_Izquierdo)
        End Select
    End Sub

    ''' <summary>
    ''' Reads an attribute of an #EXTM3U or #EXTINF line, such as tvg-logo="...". "" when absent.
    ''' </summary>
    Function Atributo_M3U(Linea As String, Nombre As String) As String
        Dim Encontrado As Match = Regex.Match(Linea, "\b" & Regex.Escape(Nombre) & "=""([^""]*)""")
        Return Encontrado.Groups(1).Value
    End Function

    ''' <summary>
    ''' Reads an M3U list into the viewer: a file path, or the URL of a remote list that
    ''' Descargador_HTML has saved as the tab's temporary list.
    ''' </summary>
    Private Sub BW_CargarCodigo_Lista_DoWork(sender As Object, e As DoWorkEventArgs) Handles BW_CargarCodigo_Lista.DoWork
        Dim Ruta As String = e.Argument
        If Ruta.ToLower.StartsWith("http://") Or Ruta.ToLower.StartsWith("https://") Then Ruta = Obtener_PELLAREL_TMP_LIST_ACTUAL()
        Dim Historial As String = ""
        THREADSAFE_CALL(Sub()
                            toolstrip3.Visible = True
                            toolstriplabel5.Text = "Cargando lista"
                            ' The next idle tick of Requisador_Perrito names the tab from the history.
                            TEXTO_YA_ESTABLECIDO = False
                            VisorListasPublico.Controls.Clear()
                            Historial = Obtener_URL_Historial(True)
                        End Sub)
        Dim Categoria As String = Leer_TAG_Item(VisorListasPublico.Tag, "CATEGORIA_LISTA_ACTUAL_SELECCIONADA")
        Dim Busqueda As String = QuitarAcentos(Leer_TAG_Item(VisorListasPublico.Tag, "FULLSEARCH_LISTA_ACTUAL_SELECCIONADA").ToLower)
        Dim Lineas As String() = If(File.Exists(Ruta), File.ReadAllLines(Ruta, Encoding.UTF8), {})
        Dim Grupos As New List(Of String)
        Dim Resultados As Integer = 0
        For i As Integer = 0 To Lineas.Length - 1
            Dim Linea As String = Lineas(i).Trim()
            If Linea.StartsWith("#EXTM3U") And Atributo_M3U(Linea, "url-tvg") <> "" Then
                Guardar_EPG_Lista(Historial, Atributo_M3U(Linea, "url-tvg"))
            End If
            If Not Linea.StartsWith("#EXTINF") Or i + 1 >= Lineas.Length Then Continue For
            Dim URL As String = Lineas(i + 1).Trim()
            ' The name follows the first comma outside the quoted attributes.
            Dim Comillas As Boolean = False, Nombre As String = ""
            For c As Integer = 0 To Linea.Length - 1
                If Linea(c) = """"c Then Comillas = Not Comillas
                If Linea(c) = ","c And Not Comillas Then
                    Nombre = Linea.Substring(c + 1).Trim()
                    Exit For
                End If
            Next
            Dim Grupo As String = Atributo_M3U(Linea, "group-title")
            If Busqueda <> "" Then
                If Not QuitarAcentos(Nombre.ToLower).Contains(Busqueda) Then Continue For
            ElseIf Categoria <> "" Then
                If Grupo <> Categoria Then Continue For
            ElseIf Grupo <> "" Then
                If Not Grupos.Contains(Grupo) Then
                    Grupos.Add(Grupo)
                    THREADSAFE_CALL(Sub() AgregarItem_ListaActual(Grupo, Historial & "[PELLAREL_LIST_SELECTED_CATEGORY]" & Grupo & "[/PELLAREL_LIST_SELECTED_CATEGORY]", CrearImageText(WebUtility.HtmlDecode("&#xE2C7;"), COLOR_ICONOS_GENERICOS, 100)))
                End If
                Continue For
            End If
            Resultados += 1
            Dim Logo As String = Atributo_M3U(Linea, "tvg-logo")
            Dim Identificador_EPG As String = Atributo_M3U(Linea, "tvg-id")
            If Identificador_EPG = "" Then Identificador_EPG = Atributo_M3U(Linea, "tvg-name")
            Dim Codigo_M3U As String = Lineas(i) & vbNewLine & Lineas(i + 1)
            THREADSAFE_CALL(Sub()
                                Dim Imagen As Bitmap = Nothing
                                Dim Logo_Externo As String = Logo
                                If Logo.StartsWith("PELLAREL_INTERNAL_LOGO://") Then
                                    Logo_Externo = ""
                                    Dim Control_Logo = Controls.Find(Logo.Remove(0, "PELLAREL_INTERNAL_LOGO://".Length), True)
                                    If Control_Logo.Length > 0 AndAlso TypeOf Control_Logo(0) Is PictureBox Then Imagen = CType(Control_Logo(0), PictureBox).Image
                                End If
                                AgregarItem_ListaActual(Nombre, URL, Imagen, Nothing, Nothing, Logo_Externo, Codigo_M3U, Identificador_EPG)
                            End Sub)
        Next
        If Busqueda <> "" And Resultados = 0 Then
            THREADSAFE_CALL(Sub() AgregarItem_ListaActual("No se encontraron resultados", "PELLAREL_NULL", CrearImageText(WebUtility.HtmlDecode("&#xE000;"), COLOR_ICONOS_GENERICOS, 100)))
        End If
        Agregar_TAG_Item(VisorListasPublico.Tag, "LOGO_POSICION_ACTUAL", "")
        Me.Invoke(New dlgTimerEnable(AddressOf TimerEnable), Requisador_DescargaLogos, True)
        CambiarVisibilidadObjeto_THREADSAFE(toolstrip3, False)
    End Sub

    ''' <summary>
    ''' Stores the guide named by a list's header for the list's history URL, with no update date.
    ''' One already stored stays, unless the embedded guide has priority and differs.
    ''' </summary>
    Sub Guardar_EPG_Lista(Clave As String, Guia As String)
        Dim Guardada As String = Leer_Settings_THREADSAFE("Archivos/EPG_Config.PELLAREL", Clave)
        Dim Prioridad As String = Leer_Settings_THREADSAFE("Archivos/Opciones.PELLAREL", "PELLAREL_EPG_PRIORITIZE_EPG_EMBED_URL")
        If Guardada = "" Or (Prioridad = "Habilitado" And Not Guardada.StartsWith(Guia & "[PELLAREL_EPG_UPDATE_DATE=")) Then
            THREADSAFE_CALL(Sub() Escribir_Settings("Archivos/EPG_Config.PELLAREL", Clave, Guia & "[PELLAREL_EPG_UPDATE_DATE=00000000]"))
        End If
    End Sub

    ''' <summary>
    ''' Fetches the logos of the viewer's items whenever the logo worker is free.
    ''' </summary>
    Private Sub Requisador_DescargaLogos_Tick(sender As Object, e As EventArgs) Handles Requisador_DescargaLogos.Tick
        If Not BW_DescargaLogos.IsBusy Then BW_DescargaLogos.RunWorkerAsync()
    End Sub

End Class
