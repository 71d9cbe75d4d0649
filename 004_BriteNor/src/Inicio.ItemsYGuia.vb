' Builds the channel-list item buttons for the main form and shows the programme guide for a
' channel. Each item button carries its metadata as "name=value" lines in a ListBox kept in its
' Tag; Agregar_TAG_Item writes these lines and Leer_TAG_Item reads them back, both through Invoke
' on the form. Clicking an item's guide button reads the list's guide setting and either hands the
' request to a plugin or starts BW_EPG. BW_EPG downloads or reuses a cached XMLTV file, finds the
' programme on now and the next two for the channel, and shows them in a dialog.
' LAST_INDENTIFICADOR_EPG and reproductor_esta_cargando are shared between the click handler and
' the worker, and helpers resize logos, render text to images and end running executables.
Imports System.Reflection
Imports System.Globalization
Imports System.Threading
Imports System.IO
Imports System.Net
Imports System.ComponentModel
Imports System.Deployment.Application
Imports System.Management
Imports System.Reflection.Assembly
Imports System.Security.Cryptography
Imports System.Text
Imports System.Media
Imports System.Xml
Imports System.Xml.XPath
Imports System.Runtime.InteropServices
Imports System.Drawing.Text
Imports System.Collections.Generic

Partial Public Class Inicio
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Gives the guide button nested in each item its hover text.
    ''' </summary>
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

#Region "Variables"

    ''' <summary>
    ''' Set to a marker prefix followed by the guide source just before BW_EPG_DoWork starts a
    ''' download through Descargador_HTML.
    ''' </summary>
    Public Descargador_HTML_CONTENIDO_A_TRATAR As String

#End Region

    ''' <summary>
    ''' Reader over the guide file; BW_EPG_DoWork closes it and opens a new one on each run, and
    ''' closes it again when done.
    ''' </summary>
    Public XML_Reader As XmlTextReader

#Region "FUNCIONES"

    ''' <summary>
    ''' Scales the image to fit an Alto by Ancho box while keeping its aspect ratio. It first
    ''' matches the height and shrinks to the width only if the result is too wide. The canvas is
    ''' Ancho plus the margin wide and Alto high, and the image is centred in the Ancho by Alto
    ''' area, leaving the margin empty on the right. Example: 200x100 into 50x50 with margin 6 first
    ''' gives 100x50, which is too wide, so 50x25 is drawn at (0,12) on a 56x50 bitmap.
    ''' </summary>
    Public Function LogoResize(Imagen_Original As Image, Alto As Integer, Ancho As Integer, EspaciadoMargenDerecho As Integer) As Image
        Dim Sol1Height As Integer
        Dim Sol1Width As Integer
        Sol1Height = Alto
        Sol1Width = (Sol1Height / Imagen_Original.Height) * Imagen_Original.Width
        If (Sol1Width > Ancho) Then
            Sol1Width = Ancho
            Sol1Height = (Sol1Width / Imagen_Original.Width) * Imagen_Original.Height
        End If

        Dim Resta1, Resta2 As String
        Dim SumaW, SumaH As Integer
        ' Leftover space in each direction; half of it becomes the offset that centres the image.
        Resta1 = Ancho - Sol1Width
        Resta2 = Alto - Sol1Height
        ' Works out to Ancho plus the margin, since the scaled width and the leftover add back up
        ' to Ancho.
        SumaW = (Sol1Width + EspaciadoMargenDerecho) + Resta1
        SumaH = Sol1Height + Resta2
        Dim Bmp As New Bitmap(SumaW, SumaH)
        Dim graf As Graphics = Graphics.FromImage(Bmp)
        graf.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        graf.DrawImage(Imagen_Original, CInt(Resta1 / 2), CInt(Resta2 / 2), Sol1Width, Sol1Height)
        graf.Dispose()
        Return Bmp
    End Function
    ''' <summary>
    ''' Renders the text once, in the first family of CONTENEDOR_FUENTES_CUSTOM, onto a transparent
    ''' bitmap sized to the measured text. Any exception while building the font, measuring or
    ''' drawing returns Nothing instead of an image.
    ''' </summary>
    Public Function CrearImageText(Texto As String, ColorTexto As Color, TamañoTexto As Integer)
        Try
            Dim Texto_x As String = Texto
            Dim ColorTexto_x As Color = ColorTexto
            Dim ColorFondo_x As Color = Color.Transparent
            Dim TamañoTexto_x As Integer = TamañoTexto

            Dim Fuente_x As New Font(New FontFamily(CONTENEDOR_FUENTES_CUSTOM.Families(0).Name), TamañoTexto_x, FontStyle.Regular)

            ' The measured size becomes the bitmap size, and the text is drawn from the top-left
            ' corner with no margin added.
            Dim AnchoBMP_x As Integer = TextRenderer.MeasureText(Texto_x, Fuente_x).Width
            Dim AltoBMP_x As Integer = TextRenderer.MeasureText(Texto_x, Fuente_x).Height
            Dim IMAGEN_A_CREAR_x As New Bitmap(AnchoBMP_x, AltoBMP_x)
            Dim GRAFICOS_x As Graphics = Graphics.FromImage(IMAGEN_A_CREAR_x)
            Dim PUNTO_INICIAL_x As New Point(0, 0)
            Dim PINCEL_x As SolidBrush
            Dim PINCEL2_x As SolidBrush
            PINCEL_x = New SolidBrush(ColorTexto_x)
            PINCEL2_x = New SolidBrush(ColorFondo_x) ' El color de fondo de la imagen

            GRAFICOS_x.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
            GRAFICOS_x.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            GRAFICOS_x.FillRectangle(PINCEL2_x, 0, 0, AnchoBMP_x, AltoBMP_x)
            GRAFICOS_x.DrawString(Texto_x, Fuente_x, PINCEL_x, PUNTO_INICIAL_x)
            ' The graphics, brushes and font are released here and only the bitmap is returned, so
            ' disposing the image is left to the caller.
            GRAFICOS_x.Dispose()
            PINCEL_x.Dispose()
            PINCEL2_x.Dispose()
            Fuente_x.Dispose()
            Return IMAGEN_A_CREAR_x
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Sets the item and font sizes from the ITEM_SIZE option: Medio gives 50 and 10, Grande 100
    ''' and 20, Extra Grande 200 and 30. Any other value leaves TAMAÑO_ITEMS and TAMAÑO_FUENTE_ITEMS
    ''' as they were. Items built before this runs keep the older sizes, because
    ''' AgregarItem_ListaActual reads both values when it creates each button.
    ''' </summary>
    Function Definir_Tamaño_Items()
        If (Leer_Settings("Archivos/Opciones.PELLAREL", "ITEM_SIZE") = "Medio") Then
            TAMAÑO_ITEMS = 50
            TAMAÑO_FUENTE_ITEMS = 10
        End If
        If (Leer_Settings("Archivos/Opciones.PELLAREL", "ITEM_SIZE") = "Grande") Then
            TAMAÑO_ITEMS = 100
            TAMAÑO_FUENTE_ITEMS = 20
        End If
        If (Leer_Settings("Archivos/Opciones.PELLAREL", "ITEM_SIZE") = "Extra Grande") Then
            TAMAÑO_ITEMS = 200
            TAMAÑO_FUENTE_ITEMS = 30
        End If
    End Function
    ''' <summary>
    ''' Maps the ITEM_STYLE option onto the list viewer: Original is a plain list, Cuadricula a flow
    ''' grid, and Cuadricula centrada a centred flow grid. Other values change nothing.
    ''' AgregarItem_ListaActual checks MODO to choose the button layout.
    ''' </summary>
    Function Definir_Estilo_Items()
        If (Leer_Settings("Archivos/Opciones.PELLAREL", "ITEM_STYLE") = "Original") Then
            VisorListasPublico.MODO = "NORMAL"
            VisorListasPublico.FLOW_ALIGN = "NORMAL"
        End If
        If (Leer_Settings("Archivos/Opciones.PELLAREL", "ITEM_STYLE") = "Cuadricula") Then
            VisorListasPublico.MODO = "FLOW"
            VisorListasPublico.FLOW_ALIGN = "NORMAL"
        End If
        If (Leer_Settings("Archivos/Opciones.PELLAREL", "ITEM_STYLE") = "Cuadricula centrada") Then
            VisorListasPublico.MODO = "FLOW"
            VisorListasPublico.FLOW_ALIGN = "CENTER"
        End If
    End Function

    ''' <summary>
    ''' Empties the key=value list of an item's Tag through late binding; any error, such as an
    ''' object without Items, is ignored.
    ''' </summary>
    Sub Reiniciar_TAG_Item(Control)
        On Error Resume Next
        Control.items.clear()
    End Sub
    ''' <summary>
    ''' Appends one "name=value" line on the UI thread through Invoke and waits for the add to
    ''' finish. A repeated name adds a second line rather than replacing the first.
    ''' </summary>
    Sub Agregar_TAG_Item(Control As Object, Nombre As String, Valor As String)
        Me.Invoke(New MethodInvoker(Sub()
                                        Control.Items.Add(Nombre & "=" & Valor)
                                    End Sub))
    End Sub
    Function Leer_TAG_Item(Control As Object, Nombre As String) As String
        Dim Valor_Encontrado As String = ""
        Try
            Me.Invoke(New MethodInvoker(Sub()
                                            Dim Contenido As String
                                            Contenido = ""
                                            For Each Linea_Actual In Control.items
                                                If Linea_Actual.tostring.StartsWith(Nombre & "=") Then
                                                    Contenido = Linea_Actual.tostring
                                                    Valor_Encontrado = Contenido.Remove(0, Contenido.IndexOf("=") + 1)
                                                End If
                                            Next
                                        End Sub))
        Catch ex As Exception
            Return Valor_Encontrado
        End Try
        Return Valor_Encontrado
    End Function
    ''' <summary>
    ''' Builds one list item as a Button whose Tag is a ListBox of metadata lines, copies its look
    ''' from Button8, and hands it to Agregar_Item_Lista_Canales_DesdeBW. The URL line is stored
    ''' after any contextual block has been cut out of it. When a guide identifier is given, a small
    ''' guide button is nested inside the item so that its handler can reach the item's Tag through
    ''' its parent.
    ''' </summary>
    Sub AgregarItem_ListaActual(Nombre As String, URL As String, Imagen As Bitmap, Optional Color_Fuente As Color = Nothing, Optional Color_Fondo As Color = Nothing, Optional ImagenURL As String = Nothing, Optional CODIGO_M3U As String = Nothing, Optional IDENTIFICADOR_EPG As String = Nothing)
        Dim bto As New Button
        bto.Tag = New ListBox
        If Not String.IsNullOrEmpty(IDENTIFICADOR_EPG) Then
            Agregar_TAG_Item(bto.Tag, "IDENTIFICADOR_EPG", IDENTIFICADOR_EPG)
        End If
        If Not String.IsNullOrEmpty(ImagenURL) Then
            If ImagenURL.Contains("NO_ALMACENAR://") Then
                Agregar_TAG_Item(bto.Tag, "ALMACENAR_IMAGEN", "Deshabilitado")
                ImagenURL = ImagenURL.Replace("NO_ALMACENAR://", "")
            Else
                Agregar_TAG_Item(bto.Tag, "ALMACENAR_IMAGEN", "Habilitado")
            End If
            Agregar_TAG_Item(bto.Tag, "IMAGEN", "LOGO_EXTERNO://" & ImagenURL)
        End If
        If URL.Contains("[CONTEXTUAL ") Then
            Dim CONTEXT_MENU As String
            CONTEXT_MENU = URL.Remove(0, URL.IndexOf("[CONTEXTUAL "))
            CONTEXT_MENU = CONTEXT_MENU.Remove(CONTEXT_MENU.LastIndexOf("[/CONTEXTUAL]")) & "[/CONTEXTUAL]"
            Agregar_TAG_Item(bto.Tag, "CONTEXT_MENU", CONTEXT_MENU)
            Dim URL_VALIDO As String
            URL_VALIDO = URL.Remove(0, URL.IndexOf("[CONTEXTUAL "))
            URL_VALIDO = URL_VALIDO.Remove(URL_VALIDO.LastIndexOf("[/CONTEXTUAL]")) & "[/CONTEXTUAL]"
            ' Replace removes every copy of the block, not just the first.
            URL = URL.Replace(URL_VALIDO, "")
        End If
        If Not String.IsNullOrEmpty(CODIGO_M3U) Then
            Agregar_TAG_Item(bto.Tag, "CODIGO_M3U", CODIGO_M3U)
        End If
        If Not Imagen Is Nothing Then
            ' Resizes a copy so the caller's bitmap is left as it was. The copy is freed once
            ' LogoResize has drawn it onto a new bitmap sized to the item box plus a 6-pixel right
            ' margin.
            Dim Copia_Imagen As New Bitmap(Imagen)
            bto.Image = LogoResize(Copia_Imagen, TAMAÑO_ITEMS, TAMAÑO_ITEMS, 6)
            Copia_Imagen.Dispose()
        End If
        bto.TextAlign = Button8.TextAlign
        bto.ImageAlign = Button8.ImageAlign
        bto.FlatStyle = Button8.FlatStyle
        bto.FlatAppearance.BorderSize = 0
        bto.Font = New Font("Segoe UI", TAMAÑO_FUENTE_ITEMS, FontStyle.Regular)
        ' Omitted colours arrive as an empty Color, so comparing with New Color tells whether one
        ' was passed. The back colour is set only when given. With no text colour, the text takes
        ' the opposite of the given back colour; with neither colour given, both stay at the
        ' button defaults.
        If Not Color_Fondo = New Color Then
            bto.BackColor = Color_Fondo
        Else
            Color_Fondo = New Color
        End If
        If Color_Fuente = New Color Then
            If Not Color_Fondo = New Color Then bto.ForeColor = ObtenerColorOpuesto(Color_Fondo)
        Else
            bto.ForeColor = Color_Fuente
        End If
        bto.TextImageRelation = Button8.TextImageRelation
        ' The height is the logo size plus 10 pixels; in flow mode both sides are replaced below.
        bto.Size = (New Point(0, TAMAÑO_ITEMS + 10))
        bto.UseMnemonic = Button8.UseMnemonic
        bto.AutoSize = False
        bto.UseCompatibleTextRendering = Button8.UseCompatibleTextRendering
        bto.Text = Nombre
        Agregar_TAG_Item(bto.Tag, "URL", URL)
        bto.Padding = New System.Windows.Forms.Padding(20, 0, 20, 0)
        bto.Dock = Button8.Dock
        If VisorListasPublico.MODO = "FLOW" Then
            Dim Tamaño_Grid As String
            ' Grid tiles are twice the item size, at least 125 high and 1.5 times as wide. Size 50
            ' gives 100, which is raised to 125, so the tile is 188x125 after rounding; 100 gives
            ' 300x200, and 200 gives 600x400.
            Tamaño_Grid = Int(TAMAÑO_ITEMS) * 2
            If Tamaño_Grid < 125 Then
                Tamaño_Grid = 125
            End If
            bto.Size = (New Point(Tamaño_Grid * 1.5, Tamaño_Grid))
            bto.UseCompatibleTextRendering = True
            bto.AutoEllipsis = True
            bto.TextImageRelation = TextImageRelation.ImageAboveText
            bto.ImageAlign = ContentAlignment.TopCenter
            bto.TextAlign = ContentAlignment.BottomCenter
        End If

        If Not String.IsNullOrEmpty(IDENTIFICADOR_EPG) Then

            Dim bto_EPG As New Button
            ToolTip1.SetToolTip(bto_EPG, "Ver EPG")
            ' A zero alpha makes the guide button's background transparent over the item.
            bto_EPG.BackColor = Color.FromArgb(0, 127, 0, 0)
            bto_EPG.MaximumSize = New Size(25, 0)
            bto_EPG.UseCompatibleTextRendering = True
            bto_EPG.Font = New Font(New FontFamily(CONTENEDOR_FUENTES_CUSTOM.Families(0).Name), 10, FontStyle.Regular)
            ' The label is a glyph of the custom font set on the line above, produced from an HTML
            ' character reference.
            bto_EPG.Text = WebUtility.HtmlDecode("&#xE8B5;")
            bto_EPG.TextAlign = ContentAlignment.MiddleCenter
            bto_EPG.FlatStyle = Button8.FlatStyle
            bto_EPG.FlatAppearance.BorderSize = 0
            bto_EPG.Dock = DockStyle.Left

            ' In flow mode the guide button becomes a 25-pixel strip across the bottom, as wide as
            ' the item, and the item's bottom padding of 20 keeps its text above that strip.
            ' Otherwise it is a 25-pixel column on the left.
            If VisorListasPublico.MODO = "FLOW" Then
                bto.Padding = New System.Windows.Forms.Padding(20, 0, 20, 20)
                bto_EPG.Text = WebUtility.HtmlDecode("&#xE8B5;") & " " & WebUtility.HtmlDecode("&#xE5D8;")
                bto_EPG.MaximumSize = New Size(0, 25)
                bto_EPG.MinimumSize = New Size(bto.Width, 25)
                bto_EPG.Dock = DockStyle.Bottom
            End If

            bto_EPG.TabIndex = 0
            ' With TabStop off, keyboard focus moves between items rather than into their guide
            ' buttons.
            bto_EPG.TabStop = False
            bto.Controls.Add(bto_EPG)
            AddHandler bto_EPG.MouseUp, AddressOf EPG_ADVICE_MouseUp
        End If
        Agregar_Item_Lista_Canales_DesdeBW(bto)
        ' In list mode the new item is moved to child index 0, the front of the z-order, which
        ' also decides where a docked control is laid out among its siblings.
        If VisorListasPublico.MODO = "NORMAL" Then
            VisorListasPublico.Controls.SetChildIndex(bto, 0)
        End If
        ' Mouse and key releases on the item go to separate handlers, and the key handler turns
        ' the menu key and Space into right and left clicks.
        AddHandler bto.MouseUp, AddressOf Item_Lista_Actual_MouseUp
        AddHandler bto.KeyUp, AddressOf Item_Lista_Actual_KeyUp
    End Sub
    ''' <summary>
    ''' Handles a left click on an item's guide button. The guide source for the current list is
    ''' read from EPG_Config.PELLAREL under the key returned by Obtener_URL_Historial(True). A value
    ''' starting with PELLAREL_PLUGIN_ is cut before its update-date tag, gets the channel
    ''' identifier appended and goes to ItemLista_Fake_Click_THREADSAFE. Any other value starts
    ''' BW_EPG with the full setting. Clicks made while BW_EPG is busy are dropped, and any error is
    ''' ignored.
    ''' </summary>
    Sub EPG_ADVICE_MouseUp(sender As Object, e As MouseEventArgs)
        On Error Resume Next
        ' Focus moves to the list first, and DoEvents processes the pending messages before the
        ' guide work starts.
        VisorListasPublico.Focus()
        Application.DoEvents()
        If e.Button = MouseButtons.Left Then
            LAST_INDENTIFICADOR_EPG = ""
            Dim KEY_EPG_CONFIG_x As String = Obtener_URL_Historial(True)
            Dim VALUE_EPG_CONFIG_x As String = Leer_Settings("Archivos/EPG_Config.PELLAREL", KEY_EPG_CONFIG_x)
            If VALUE_EPG_CONFIG_x.StartsWith("PELLAREL_PLUGIN_") Then
                If Not BW_EPG.IsBusy Then
                    EPG_BUTTON_ACCION_PLUGIN = True
                    ' The identifier is read through sender.parent because the guide button sits
                    ' inside the item button whose Tag holds the metadata.
                    LAST_INDENTIFICADOR_EPG = Leer_TAG_Item(sender.parent.tag, "IDENTIFICADOR_EPG")
                    VALUE_EPG_CONFIG_x = VALUE_EPG_CONFIG_x.Remove(VALUE_EPG_CONFIG_x.IndexOf("[PELLAREL_EPG_UPDATE_DATE"))
                    ItemLista_Fake_Click_THREADSAFE("Visor de EPG", VALUE_EPG_CONFIG_x & LAST_INDENTIFICADOR_EPG, New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
                End If
                Exit Sub
            Else
                ' A value that neither starts with http nor names an existing local file, once its
                ' date tag is cut off, is taken as a web address missing its scheme.
                If Not VALUE_EPG_CONFIG_x.ToLower.StartsWith("http") Then
                    If Not File.Exists(VALUE_EPG_CONFIG_x.Remove(VALUE_EPG_CONFIG_x.IndexOf("[PELLAREL_EPG_UPDATE_DATE="))) Then
                        VALUE_EPG_CONFIG_x = "http://" & VALUE_EPG_CONFIG_x
                    End If
                End If
            End If


            If Not BW_EPG.IsBusy Then
                ' LAST_INDENTIFICADOR_EPG is set before the worker starts, since DoWork reads the
                ' channel from it rather than from its argument.
                LAST_INDENTIFICADOR_EPG = Leer_TAG_Item(sender.parent.tag, "IDENTIFICADOR_EPG")
                BW_EPG.RunWorkerAsync(VALUE_EPG_CONFIG_x)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Runs on the worker thread and proceeds only when no download, plugin job, playback load or
    ''' list load is busy. It marks reproductor_esta_cargando while it works and clears it on both
    ''' outcomes. The guide is a local file when the link names one. Otherwise it is cached in EPG
    ''' under the MD5 of the link and downloaded again only when the stored stamp is not today's or
    ''' the cache file is missing. It then collects up to three programmes for the channel and shows
    ''' them in a dialog.
    ''' </summary>
    Private Sub BW_EPG_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BW_EPG.DoWork
        On Error Resume Next
        Dim KEY_EPG_CONFIG_x As String = Obtener_URL_Historial(True)
        Dim VALUE_EPG_CONFIG_x As String = Leer_Settings("Archivos/EPG_Config.PELLAREL", KEY_EPG_CONFIG_x)

        If VALUE_EPG_CONFIG_x.StartsWith("PELLAREL_PLUGIN_") Then
            ' A plugin source first stops any running plugin job and waits for it to end, so the
            ' busy check below can pass.
            BW_Plugins.CancelImmediately()
            While BW_Plugins.IsBusy
                Thread.Sleep(100)
            End While
        End If

        If Not reproductor_esta_cargando And Not Descargador_HTML.IsBusy And Not BW_Plugins.IsBusy And Not BW_CargarCodigo_Lista.IsBusy Then
            MostrarEstado_THREADSAFE("Obteniendo EPG")
            reproductor_esta_cargando = True

            Dim Link As String = e.Argument

            Dim link_update_data As String
            ' The stamp starts after "[PELLAREL_EPG_UPDATE_DATE=". The last character, "]", is then
            ' dropped, so "...[PELLAREL_EPG_UPDATE_DATE=yyyyMMdd]" yields the stamp yyyyMMdd.
            link_update_data = Link.Remove(0, Link.IndexOf("[PELLAREL_EPG_UPDATE_DATE=") + "[PELLAREL_EPG_UPDATE_DATE=".Length)
            link_update_data = link_update_data.Remove(link_update_data.Length - 1)

            ' Link keeps only the part before the date tag.
            Link = Link.Remove(Link.IndexOf("[PELLAREL_EPG_UPDATE_DATE="))
            Directory.CreateDirectory("EPG")

            Dim EPGSavePath As String
            EPGSavePath = ""

            If Not File.Exists(Link) Then
                EPGSavePath = "EPG/" & GetMD5Hash(Link)

                Dim Current_Data As String = DateTime.Now.ToString("yyyyMMdd")

                ' A stamp of today with the cache file present skips the download, so while that
                ' file stays, a remote guide is fetched at most once per day per list.
                If link_update_data = Current_Data And File.Exists(EPGSavePath) Then
                    Console.WriteLine("EPG parece estar actualizado :)")
                Else
                    Descargador_HTML.Encoding = System.Text.Encoding.UTF8
                    Descargador_HTML.Headers.Clear()
                    Descargador_HTML_CONTENIDO_A_TRATAR = "PELLAREL_DOWNLOAD_EPG://" & Link
                    If Not Link.ToLower.StartsWith("http") Then
                        Link = "http://127.0.0.1/" 'Agregado para que pueda ser comaptible con el archivo de configuración de EPG.
                    End If
                    Descargador_HTML_DownloadFileAsync_THREADSAFE(Link, EPGSavePath)

                    ' The download runs asynchronously on Descargador_HTML, so this worker polls
                    ' every 100 ms until it ends before reading the file.
                    While Descargador_HTML.IsBusy
                        Thread.Sleep(100)
                    End While

                    Dim Contenido_de_Actualizacion As String
                    ' The new stamp is saved under the same list key, where the check above
                    ' compares it on the next run.
                    Contenido_de_Actualizacion = Link & "[PELLAREL_EPG_UPDATE_DATE=" & DateTime.Now.ToString("yyyyMMdd") & "]"
                    Escribir_Settings("Archivos/EPG_Config.PELLAREL", Obtener_URL_Historial(True), Contenido_de_Actualizacion)
                End If
            Else
                EPGSavePath = Link
            End If

            If File.Exists(EPGSavePath) Then
                Dim EPG_Parseado_x As String
                EPG_Parseado_x = ""

                Dim NOMBRE_CANAL_x As String = LAST_INDENTIFICADOR_EPG
                Dim Texto_EPG As String = File.ReadAllText(EPGSavePath)
                ' If the identifier matches a channel's display name, the id of the closest
                ' preceding "<channel id=" tag is used instead; 13 is the length of that text plus
                ' the opening quote. Example: <channel id="c1"><display-name>Uno</display-name>
                ' with identifier Uno gives c1. Otherwise the identifier is matched against
                ' programme channel attributes as it is.
                If Texto_EPG.Contains(">" & NOMBRE_CANAL_x & "</display-name>") Then
                    Texto_EPG = Texto_EPG.Remove(Texto_EPG.IndexOf(">" & NOMBRE_CANAL_x & "</display-name>"))
                    Texto_EPG = Texto_EPG.Remove(0, Texto_EPG.LastIndexOf("<channel id=") + 13)
                    Texto_EPG = Texto_EPG.Remove(Texto_EPG.IndexOf(""""))
                    NOMBRE_CANAL_x = Texto_EPG
                End If

                XML_Reader.Close()
                XML_Reader = New XmlTextReader(EPGSavePath)
                ' With no resolver set, external references in the guide file are not resolved.
                XML_Reader.XmlResolver = Nothing
                XML_Reader.Settings.IgnoreWhitespace = True
                XML_Reader.Settings.CheckCharacters = False
                Dim Programas_Encontrados As Integer
                Programas_Encontrados = 0
                Dim TiempoInicio_Millis As String
                TiempoInicio_Millis = Nothing
                Dim TiempoInicio As DateTime = Nothing
                Dim TiempoInicio_PROGRAMA_ACTUAL_x As DateTime

                Dim Lectura_Terminada As Boolean
                Lectura_Terminada = False
                ' ReadOuterXml leaves the reader on the node after the programme, which may be the
                ' next programme; the loop then looks at that node before reading on.
                Dim Nodo_Ya_Leido As Boolean = False
                While (Nodo_Ya_Leido OrElse XML_Reader.Read()) And Lectura_Terminada = False
                    Nodo_Ya_Leido = False
                    If XML_Reader.name = "programme" Then

                        Dim Attr_Channel As String = XML_Reader.GetAttribute("channel")
                        If Not String.IsNullOrEmpty(Attr_Channel) Then
                            If Attr_Channel = NOMBRE_CANAL_x Then
                                ' Until the first hit, the reference is reset to now (truncated to
                                ' whole seconds) on every programme and shifted again below, so
                                ' the shift never accumulates.
                                If Programas_Encontrados = 0 Then
                                    TiempoInicio_Millis = DateTime.Now.ToString("yyyyMMddHHmmss")
                                    TiempoInicio = DateTime.ParseExact(TiempoInicio_Millis, "yyyyMMddHHmmss",
                                    System.Globalization.CultureInfo.InvariantCulture)
                                End If
                                Dim Attr_Start, Attr_Stop As String
                                ' Start and stop hold "yyyyMMddHHmmss +hhmm": the part before the
                                ' space is the time and the part after it is the offset.
                                Attr_Start = XML_Reader.GetAttribute("start")
                                ' The offset "+hhmm" is read as hours, so "+0530" gives 5.5.
                                Dim TimeZone As String = Attr_Start.Remove(0, Attr_Start.IndexOf(" ") + 1)
                                TimeZone = CInt(TimeZone) \ 100 + (CInt(TimeZone) Mod 100) / 60
                                Attr_Start = Attr_Start.Remove(Attr_Start.IndexOf(" "))
                                Attr_Stop = XML_Reader.GetAttribute("stop")
                                Attr_Stop = Attr_Stop.Remove(Attr_Stop.IndexOf(" "))
                                Dim DIFERENCIA_TIMEZONES_LOCAL As String
                                ' Both offsets are in hours, so "+0100" in the file reads as 1 and
                                ' a local "02:00:00" reads as 2. With those values the displayed
                                ' times get +1 hour and the reference time gets -1 hour, moving
                                ' "now" into the file's zone and the results back into local time.
                                DIFERENCIA_TIMEZONES_LOCAL = TimeZoneInfo.Local.GetUtcOffset(DateTime.UtcNow).TotalHours
                                Dim DIFERENCIA_TIMEZONES_PARA_AGREGAR_A_TIEMPOS As String = CDbl(DIFERENCIA_TIMEZONES_LOCAL) - CDbl(TimeZone)
                                DIFERENCIA_TIMEZONES_LOCAL = CDbl(TimeZone) - CDbl(DIFERENCIA_TIMEZONES_LOCAL)
                                If Programas_Encontrados = 0 Then
                                    TiempoInicio = TiempoInicio.AddHours(DIFERENCIA_TIMEZONES_LOCAL) 'Agrega información de zona horaria dependiendo el "start"
                                End If

                                TiempoInicio_PROGRAMA_ACTUAL_x = DateTime.ParseExact(Attr_Start, "yyyyMMddHHmmss",
                                System.Globalization.CultureInfo.InvariantCulture)

                                Dim TiempoFin_PROGRAMA_ACTUAL_x As DateTime
                                TiempoFin_PROGRAMA_ACTUAL_x = DateTime.ParseExact(Attr_Stop, "yyyyMMddHHmmss",
                                System.Globalization.CultureInfo.InvariantCulture)

                                ' A programme counts when the reference time lies between its
                                ' start and stop. After a hit the reference moves one second past
                                ' its stop, so the next hit is the programme that follows,
                                ' provided the file lists it later than this one.
                                If TIEMPO_ENTRE_TIEMPOS(TiempoInicio, TiempoInicio_PROGRAMA_ACTUAL_x, TiempoFin_PROGRAMA_ACTUAL_x) = True Then
                                    Programas_Encontrados = Programas_Encontrados + 1

                                    Dim PROGRAMA_ACTUAL_x, Titulo_x, Descripcion_x, Estado_x As String
                                    PROGRAMA_ACTUAL_x = ""
                                    Titulo_x = ""
                                    Descripcion_x = ""
                                    Estado_x = ""
                                    ' ReadOuterXml takes the whole programme element so that title
                                    ' and desc can be pulled out of it separately.
                                    PROGRAMA_ACTUAL_x = XML_Reader.ReadOuterXml
                                    Nodo_Ya_Leido = True
                                    Titulo_x = LeerValor_ArbolitoXML(PROGRAMA_ACTUAL_x, "title")
                                    Descripcion_x = LeerValor_ArbolitoXML(PROGRAMA_ACTUAL_x, "desc")

                                    ' The first hit is labelled as on now, the second as next and
                                    ' the third as later; times are shifted into local time before
                                    ' formatting.
                                    If Programas_Encontrados = 1 Then
                                        Estado_x = "Ahora: (" & TiempoInicio_PROGRAMA_ACTUAL_x.AddHours(DIFERENCIA_TIMEZONES_PARA_AGREGAR_A_TIEMPOS).ToString("HH:mm") & " - " & TiempoFin_PROGRAMA_ACTUAL_x.AddHours(DIFERENCIA_TIMEZONES_PARA_AGREGAR_A_TIEMPOS).ToString("HH:mm") & ")"
                                    End If
                                    If Programas_Encontrados = 2 Then
                                        Estado_x = "Despues: (" & TiempoInicio_PROGRAMA_ACTUAL_x.AddHours(DIFERENCIA_TIMEZONES_PARA_AGREGAR_A_TIEMPOS).ToString("HH:mm") & " - " & TiempoFin_PROGRAMA_ACTUAL_x.AddHours(DIFERENCIA_TIMEZONES_PARA_AGREGAR_A_TIEMPOS).ToString("HH:mm") & ")"
                                    End If
                                    If Programas_Encontrados = 3 Then
                                        Estado_x = "Mas tarde: (" & TiempoInicio_PROGRAMA_ACTUAL_x.AddHours(DIFERENCIA_TIMEZONES_PARA_AGREGAR_A_TIEMPOS).ToString("HH:mm") & " - " & TiempoFin_PROGRAMA_ACTUAL_x.AddHours(DIFERENCIA_TIMEZONES_PARA_AGREGAR_A_TIEMPOS).ToString("HH:mm") & ")"
                                    End If

                                    EPG_Parseado_x = EPG_Parseado_x & vbNewLine & Estado_x & vbNewLine & Titulo_x & vbNewLine & Descripcion_x & vbNewLine
                                    ' Reading ends after the third hit or at the end of the file.
                                    If Programas_Encontrados < 3 Then
                                        TiempoInicio = TiempoFin_PROGRAMA_ACTUAL_x.AddSeconds(1)
                                    Else
                                        Lectura_Terminada = True
                                    End If

                                End If

                            End If
                        End If

                    End If
                End While

                ' toolstrip3 is hidden and the busy flag cleared before the dialog is shown.
                CambiarVisibilidadObjeto_THREADSAFE(toolstrip3, False)
                reproductor_esta_cargando = False
                XML_Reader.Close()
                ' When no programme matched, the dialog shows a fixed no-data message.
                If String.IsNullOrEmpty(EPG_Parseado_x) Then
                    EPG_Parseado_x = "Sin datos disponibles."
                    Msgbox_Custom_ThreadSafe("Visor EPG (" & NOMBRE_CANAL_x & ")", EPG_Parseado_x, Me)
                Else
                    Msgbox_Custom_ThreadSafe("Visor EPG (" & NOMBRE_CANAL_x & ")", EPG_Parseado_x & vbNewLine, Me)
                End If
            Else
                ' A guide that could not be downloaded ends the task as well.
                CambiarVisibilidadObjeto_THREADSAFE(toolstrip3, False)
                reproductor_esta_cargando = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Passes the MsgBox_Custom call to THREADSAFE_CALL, with the given window as owner;
    ''' BW_EPG_DoWork uses this wrapper rather than opening the dialog directly.
    ''' </summary>
    Function Msgbox_Custom_ThreadSafe(titulo_x As String, contenido_x As String, Form_Origen As System.Windows.Forms.IWin32Window)
        THREADSAFE_CALL(Sub()
                            MsgBox_Custom.AbrirMsgBox(titulo_x, contenido_x, Form_Origen)
                        End Sub)
    End Function

    ''' <summary>
    ''' Returns the inner XML, markup included, of the first element with the given name anywhere in
    ''' the fragment. Returns an empty string when the element is missing or the fragment fails to
    ''' parse.
    ''' </summary>
    Function LeerValor_ArbolitoXML(XML_CODE As String, VALOR_BUSQUEDA As String) As String
        On Error Resume Next
        Dim XML_READER_x As New XmlTextReader(New StringReader(XML_CODE))
        XML_READER_x.XmlResolver = Nothing
        XML_READER_x.Settings.IgnoreWhitespace = True
        XML_READER_x.Settings.CheckCharacters = False
        XML_READER_x.ReadToFollowing(VALOR_BUSQUEDA)
        Dim VALOR_ENCONTRADO_x As String = XML_READER_x.ReadInnerXml
        XML_READER_x.Dispose()

        If String.IsNullOrEmpty(VALOR_ENCONTRADO_x) Then
            Return ""
        Else
            Return VALOR_ENCONTRADO_x
        End If
    End Function

    ''' <summary>
    ''' Compares the three times as yyyyMMddHHmmss numbers, so fractions of a second are ignored and
    ''' both ends count as inside. When start is after end, the range is read as wrapping and is
    ''' true before the end or after the start. Example: 20:30 between 20:00 and 21:00 of the same
    ''' day is true, while 21:00:01 is false. Any formatting or parsing failure returns False.
    ''' </summary>
    Function TIEMPO_ENTRE_TIEMPOS(TIEMPO_ORIGEN As DateTime, startTime As DateTime, endTime As DateTime) As Boolean
        Try
            Dim currentTime As Long = Long.Parse(TIEMPO_ORIGEN.ToString("yyyyMMddHHmmss"))
            Dim startTime_L As Long = Long.Parse(startTime.ToString("yyyyMMddHHmmss"))
            Dim endTime_L As Long = Long.Parse(endTime.ToString("yyyyMMddHHmmss"))

            If currentTime = startTime_L Or currentTime = endTime_L Then
                Return True
            End If

            If startTime_L <= endTime_L Then
                Return currentTime >= startTime_L AndAlso currentTime <= endTime_L
            Else
                Return currentTime < endTime_L OrElse currentTime > startTime_L
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Keyboard counterpart of the mouse handler: the menu key acts as a right click and Space as a
    ''' left click, both at point 0,0.
    ''' </summary>
    Sub Item_Lista_Actual_KeyUp(sender As Object, e As KeyEventArgs)
        If e.KeyCode = System.Windows.Forms.Keys.Apps Then
            Item_Lista_Actual_MouseUp(sender, New MouseEventArgs(MouseButtons.Right, 0, 0, 0, 0))
        End If
        If e.KeyCode = System.Windows.Forms.Keys.Space Then
            Item_Lista_Actual_MouseUp(sender, New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
        End If
    End Sub

    ''' <summary>
    ''' Kills every running process whose name equals the given name without extension. When Esperar
    ''' is true, it waits for each one to exit before looking at the next.
    ''' </summary>
    Function Finalizar_EXE_Especifico(Proceso_SIN_EXTENCION As String, Esperar As Boolean)
        For Each Proceso In Process.GetProcesses
            If Proceso.ProcessName = Proceso_SIN_EXTENCION Then
                Proceso.Kill()
                If Esperar = True Then
                    Proceso.WaitForExit()
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Kills running processes named after each .exe found anywhere under Ruta. Files whose name
    ''' contains this application's own executable name, compared case-insensitively, are skipped,
    ''' which leaves the running program alone. Example: for App.exe, both App.exe and App.Tools.exe
    ''' are skipped. A missing folder throws DirectoryNotFoundException.
    ''' </summary>
    Function Finalizar_Todos_Los_EXE(Ruta As String, Esperar As Boolean)
        Dim di As New IO.DirectoryInfo(Ruta)
        If di.Exists Then

            For Each file In di.GetFiles("*", SearchOption.AllDirectories).Where(Function(f) f.Extension.ToLower = ".exe")


                Dim EXECUTABLE_SIN_RUTA As String
                EXECUTABLE_SIN_RUTA = Application.ExecutablePath.Remove(0, Application.ExecutablePath.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)
                EXECUTABLE_SIN_RUTA = EXECUTABLE_SIN_RUTA.Remove(EXECUTABLE_SIN_RUTA.LastIndexOf("."))
                If Not file.Name.ToLower.Contains(EXECUTABLE_SIN_RUTA.ToLower) Then

                    For Each Proceso In Process.GetProcesses
                        ' Process names carry no extension, so the file name is cut at its last
                        ' dot before comparing.
                        If Proceso.ProcessName = file.Name.Remove(file.Name.LastIndexOf(".")) Then
                            Proceso.Kill()
                            If Esperar = True Then
                                Proceso.WaitForExit()
                            End If
                        End If
                    Next

                End If

            Next
        Else
            Throw New DirectoryNotFoundException(
                "El directorio donde se necesita descomprimir no existe :(")
        End If

    End Function

#End Region

End Class
