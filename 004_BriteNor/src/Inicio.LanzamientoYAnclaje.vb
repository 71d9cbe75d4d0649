Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.Win32
Imports System.Globalization

Partial Public Class Inicio
    Inherits System.Windows.Forms.Form

    Friend WithEvents toolstriplabel5 As Label

    Public Sub BW_TRANSISTOR_REPRODUCCION_LS_YTDL_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BW_TRANSISTOR_REPRODUCCION_LS_YTDL.DoWork
        Dim url_a_reproducir As String = Leer_TAG_Item(ultimo_item_lista_clickeado.tag, "URL")
        THREADSAFE_CALL(Sub()
                            Me.toolstrip3.Visible = True
                            Me.toolstriplabel5.Text = "Analizando datos externos"
                            Me.reproductor_esta_cargando = True
                        End Sub)

        'VERIFICAMOS SI ES UN PATH LOCAL AL CUAL DEBEMOS REPRODUCIR
        Dim url_a_reproducir_limpio_manejo_paths As String = Limpiar_Manejo_Interno_De_String(url_a_reproducir, True)
        Dim es_path_local As Boolean = False
        Try
            ' A path that throws while being checked is treated as not local.
            If IO.File.Exists(url_a_reproducir_limpio_manejo_paths) Then
                es_path_local = True
            End If
        Catch
        End Try
        If es_path_local = True Then
            url_a_reproducir = "PLAYER://" & url_a_reproducir_limpio_manejo_paths
            Calidad_Actual_YouTubeDL = "best"
        End If
        'FIN COMPROBACION DE PATH LOCAL

        Dim calidad_reproduccion As String = Leer_Settings_THREADSAFE("Archivos/Opciones.PELLAREL", "GLOBAL_PLAYBACK_QUALITY")
        ' The playback setting is used for REPRODUCCION modes and the download setting for
        ' DESCARGA modes.
        Dim calidad_descarga As String = Leer_Settings_THREADSAFE("Archivos/Opciones.PELLAREL", "GLOBAL_DOWNLOAD_QUALITY")
        Dim tipo_conexion_final As String = "REPRODUCCION_MIXTA"

        'GENERAMOS LA VARIABLE DE TIPO DE CONEXIÓN
        If url_a_reproducir.StartsWith("PLAYER://") Then
            url_a_reproducir = url_a_reproducir.Replace("PLAYER://", "")
            tipo_conexion_final = "REPRODUCCION_PLAYER"
        End If

        If url_a_reproducir.StartsWith("DOWNLOAD_DIRECT://") Then
            url_a_reproducir = url_a_reproducir.Replace("DOWNLOAD_DIRECT://", "")
            tipo_conexion_final = "DESCARGA_MIXTA"
        End If

        If url_a_reproducir.StartsWith("LS_DOWNLOAD://") Then
            url_a_reproducir = url_a_reproducir.Replace("LS_DOWNLOAD://", "")
            tipo_conexion_final = "DESCARGA_LS"
        End If

        If url_a_reproducir.StartsWith("YTDL_DOWNLOAD://") Then
            url_a_reproducir = url_a_reproducir.Replace("YTDL_DOWNLOAD://", "")
            tipo_conexion_final = "DESCARGA_YTDL"
        End If
        'FIN GENERACION DE LA VARIABLE DE TIPO DE CONEXION

        'DETECTAMOS SI ES HLS O NO
        If url_a_reproducir.ToLower.Contains("youtube.com") Or url_a_reproducir.ToLower.Contains("youtu.be") Then
            ' For YouTube, an HLS result moves plain playback to the mixed Streamlink check. A
            ' non-HLS result forces youtube-dl for both playback and download. Explicit LS or YTDL
            ' downloads are left untouched.
            If ComprobarLinkYouTubeDL_Si_Es_HLS(url_a_reproducir) Then
                tipo_conexion_final = tipo_conexion_final.Replace("REPRODUCCION_PLAYER", "REPRODUCCION_MIXTA")
            Else
                tipo_conexion_final = tipo_conexion_final.Replace("REPRODUCCION_MIXTA", "REPRODUCCION_PLAYER")
                tipo_conexion_final = tipo_conexion_final.Replace("DESCARGA_MIXTA", "DESCARGA_YTDL")
            End If
        End If
        'FIN DETECTACION DE HLS O NO

        'EJECUCION DE REPRODUCCION O DESCARGA
        If tipo_conexion_final = "REPRODUCCION_PLAYER" Then

            ' "NOT_SELECTED" means no quality has been chosen yet. Local files set "best" earlier
            ' and never reach this prompt.
            If Calidad_Actual_YouTubeDL = "NOT_SELECTED" Then
                ConfigurarCalidadYouTubeDL(url_a_reproducir, calidad_reproduccion)
            End If

            LanzarReproductor(ultimo_item_lista_clickeado.text, url_a_reproducir, False, True, True, False, False)
        ElseIf tipo_conexion_final = "DESCARGA_LS" Then
            'COMPROBAMOS CALIDAD GRABADA/PREDETERMINADA EN LIVESTREAMER, de no estar el código continuará, si está, configurará
            If Calidad_Actual_Livestreamer = "NOT_SELECTED" Then
                ' An "ERROR" result from the quality dialog cancels the task and launches nothing.
                ' The youtube-dl quality calls are not checked this way.
                If ConfigurarCalidadLivestreamer(url_a_reproducir, calidad_descarga) = "ERROR" Then
                    Cancelar_Tarea_THREADSAFE()
                    Return
                End If
            End If
            'FIN COMPROBACION DE CALIDAD GRABADA/PREDETERMINADA EN LIVESTREAMER


            LanzarDescargaLivestreamer(ultimo_item_lista_clickeado.text, url_a_reproducir)
        ElseIf tipo_conexion_final = "DESCARGA_YTDL" Then
            'COMPROBAMOS CALIDAD GRABADA/PREDETERMINADA EN YOUTUBE-DL, de no estar el código continuará, si está, configurará
            If Calidad_Actual_YouTubeDL = "NOT_SELECTED" Then
                ConfigurarCalidadYouTubeDL(url_a_reproducir, calidad_descarga)
            End If
            'FIN COMPROBACION DE CALIDAD GRABADA/PREDETERMINADA EN YOUTUBE-DL

            LanzarDescargaYouTubeDL(ultimo_item_lista_clickeado.text, url_a_reproducir)
        Else
            THREADSAFE_CALL(Sub() Me.toolstriplabel5.Text = "Analizando datos externos (Streamlink)")

            '***************INICIO DE VERIFICACION CON STREAMLINK*****************
            Dim resultado_stream_link As String = ObtenerOutputProceso_INSTANT("Archivos/Python/Python.exe", Chr(34) & url_trabajo_app & "/Archivos/Streamlink/Streamlink.py" & Chr(34) & " --can-handle-url-no-redirect " & Chr(34) & url_a_reproducir.Replace(Chr(34), "%22") & Chr(34), True)
            If resultado_stream_link = "0" Then
                'comprobador de calidad pre-seteada en livestreamer.
                If tipo_conexion_final = "REPRODUCCION_MIXTA" Then
                    If Calidad_Actual_Livestreamer = "NOT_SELECTED" Then
                        If ConfigurarCalidadLivestreamer(url_a_reproducir, calidad_reproduccion) = "ERROR" Then
                            Cancelar_Tarea_THREADSAFE()
                            Return
                        End If
                    End If
                    LanzarReproduccionLivestreamer(ultimo_item_lista_clickeado.text, url_a_reproducir)
                End If
                If tipo_conexion_final = "DESCARGA_MIXTA" Then
                    If Calidad_Actual_Livestreamer = "NOT_SELECTED" Then
                        If ConfigurarCalidadLivestreamer(url_a_reproducir, calidad_descarga) = "ERROR" Then
                            Cancelar_Tarea_THREADSAFE()
                            Return
                        End If
                    End If
                    LanzarDescargaLivestreamer(ultimo_item_lista_clickeado.text, url_a_reproducir)
                End If
                'fin comprobador
            Else
                If tipo_conexion_final = "REPRODUCCION_MIXTA" Then
                    'comprobador de calidad pre-seteada en youtubedl
                    If Calidad_Actual_YouTubeDL = "NOT_SELECTED" Then
                        ConfigurarCalidadYouTubeDL(url_a_reproducir, calidad_reproduccion)
                    End If
                    'fin comprobador
                    LanzarReproductor(ultimo_item_lista_clickeado.text, url_a_reproducir, False, True, True, False, False)
                End If
                If tipo_conexion_final = "DESCARGA_MIXTA" Then
                    'comprobador de calidad pre-seteada en youtubedl
                    If Calidad_Actual_YouTubeDL = "NOT_SELECTED" Then
                        ConfigurarCalidadYouTubeDL(url_a_reproducir, calidad_descarga)
                    End If
                    'fin comprobador
                    LanzarDescargaYouTubeDL(ultimo_item_lista_clickeado.text, url_a_reproducir)
                End If
            End If
            '***************FIN VERIFICACION CON STREAMLINK*****************
        End If
        'FIN EJECUCION DE REPRODUCCION O DESCARGA
    End Sub

    Public Function AdaptarURLLiveStreamer(URL As String) As String
        Dim final_url As String = URL

        If final_url.StartsWith("rtmp://") Then
            If final_url.Contains("rtmp-raw=") = True Then
                final_url = final_url.Remove(0, (final_url.IndexOf("rtmp-raw=") + 9))
            End If
            Dim small_letter_numberA As Int16 = Convert.ToInt16("a"c)
            Dim small_letter_numberZ As Int16 = Convert.ToInt16("z"c)

            ' Only a single letter with a space on both sides is treated as a switch, so "-y" at
            ' the very end of the string stays as it is.
            For i As Int16 = small_letter_numberA To small_letter_numberZ
                Dim char_letter As Char = Convert.ToChar(i)
                Dim more_parameters As String = " -" & char_letter & " "
                final_url = final_url.Replace(more_parameters, " " & char_letter & "=")
            Next
            Dim capital_letter_numberA As Int16 = Convert.ToInt16("A"c)
            Dim capital_letter_numberZ As Int16 = Convert.ToInt16("Z"c)

            For i As Int16 = capital_letter_numberA To capital_letter_numberZ
                Dim char_letter As Char = Convert.ToChar(i)
                Dim more_parameters As String = " -" & char_letter & " "
                final_url = final_url.Replace(more_parameters, " " & char_letter & "=")
            Next

            final_url = final_url.Replace(Chr(34), "'")

            ' When a SWF address is present, any explicit swfVfy=0 or swfVfy=1 is removed and
            ' swfUrl is renamed to swfVfy, so the SWF address is sent as swfVfy.
            If final_url.Contains("swfUrl=") Then
                final_url = final_url.Replace("swfVfy=0", "")
                final_url = final_url.Replace("swfVfy=1", "")
                final_url = final_url.Replace("swfUrl=", "swfVfy=")
            End If
        End If

        Return final_url
    End Function

    ''' <summary>
    ''' Button8 acts as the style template. The "ANCLAJE_" name prefix is what the 30-item limit
    ''' counts.
    ''' </summary>
    Public Function Agregar_Item_BarraPrincipal(Nombre As String, URL As String, Imagen As Bitmap)
        Dim btn As New Button
        btn.Name = "ANCLAJE_" & Nombre

        btn.Image = Imagen
        btn.TextAlign = Button8.TextAlign
        btn.ImageAlign = Button8.ImageAlign
        btn.FlatStyle = Button8.FlatStyle
        btn.FlatAppearance.BorderSize = 0
        btn.Font = Button8.Font
        btn.TextImageRelation = Button8.TextImageRelation
        btn.Size = Button8.Size
        btn.UseMnemonic = Button8.UseMnemonic
        btn.AutoSize = True
        btn.UseCompatibleTextRendering = Button8.UseCompatibleTextRendering
        btn.AutoEllipsis = True
        btn.Text = Nombre
        btn.Tag = URL
        btn.Dock = Button8.Dock
        btn.TabStop = False

        Panel3.Controls.Add(btn)
        ' Child index 0 sets where the new button docks relative to the buttons already in the
        ' panel.
        Panel3.Controls.SetChildIndex(btn, 0)
        AddHandler btn.MouseUp, AddressOf Categoria_Clickeada
    End Function

    Public Function LimpiarUnicode(Input As String) As String
        Dim myPattern = "\\[uU]([0-9A-Fa-f]{4})"
        Dim myRegEx As New System.Text.RegularExpressions.Regex(myPattern)
        Input = myRegEx.Replace(Input, Function(match) ChrW(Integer.Parse(match.Value.Substring(2), System.Globalization.NumberStyles.HexNumber)).ToString())
        Return Input
    End Function

    ''' <summary>
    ''' A shortcut is stored as one "Name[PELLAREL_SEPARADOR_URL_ANCLAJE]URL" line. At most 30 "ANCLAJE_"
    ''' buttons are allowed, and an empty or cancelled name stops before the file is touched.
    ''' </summary>
    Public Function ArchivarItemBarraNavegacion(Nombre As String, URl As String)
        Dim cantidad_de_items As String = 0
        For Each Item In Panel3.Controls
            If Item.name.startswith("ANCLAJE_") Then cantidad_de_items += 1
        Next
        If cantidad_de_items >= 30 Then
            MsgBox_Custom.AbrirMsgBox("Error", "Superaste el limite de items admitidos.", Me)
            Return Nothing
        End If
        Dim resultado_input = InputBox_General_Custom.AbrirInputBox("Anclaje", "¿Como lo llamamos?", Nombre, Me)

        Nombre = resultado_input
        If String.IsNullOrEmpty(resultado_input) Then Return Nothing

        Dim contenido_archivo_anclaje As String = ""
        If File.Exists("Archivos/Anclaje.PELLAREL") Then
            contenido_archivo_anclaje = File.ReadAllText("Archivos/Anclaje.PELLAREL", System.Text.Encoding.UTF8)
        End If
        ' If a line already starts with the name, the content is left as is but still written back
        ' and the bar refreshed.
        If (vbLf & contenido_archivo_anclaje).Contains(vbLf & Nombre & "[PELLAREL_SEPARADOR_URL_ANCLAJE]") = False Then
            contenido_archivo_anclaje = contenido_archivo_anclaje & vbNewLine & Nombre & "[PELLAREL_SEPARADOR_URL_ANCLAJE]" & URl & vbNewLine
            ' Removes blank or whitespace-only lines, including the leading newline added when the
            ' file was empty.
            contenido_archivo_anclaje = Regex.Replace(contenido_archivo_anclaje, "^\s+$[\r\n]*", "", RegexOptions.Multiline)
        End If
        File.WriteAllText("Archivos/Anclaje.PELLAREL", contenido_archivo_anclaje, System.Text.Encoding.UTF8)
        ActualizarArchivadoBarraNavegacion()
    End Function

    ''' <summary>
    ''' Handles both the separator form and the older "Name=URL" form. The file is written only when
    ''' one of them matched.
    ''' </summary>
    Public Function DesarchivarItemBarraNavegacion(Nombre As String, URL As String)
        Dim contenido_archivo_anclaje As String = ""
        If File.Exists("Archivos/Anclaje.PELLAREL") Then
            contenido_archivo_anclaje = File.ReadAllText("Archivos/Anclaje.PELLAREL", System.Text.Encoding.UTF8)
        End If

        If contenido_archivo_anclaje.Contains(Nombre & "[PELLAREL_SEPARADOR_URL_ANCLAJE]") = True Then
            contenido_archivo_anclaje = contenido_archivo_anclaje.Replace(Nombre & "[PELLAREL_SEPARADOR_URL_ANCLAJE]" & URL, "")
            contenido_archivo_anclaje = Regex.Replace(contenido_archivo_anclaje, "^\s+$[\r\n]*", "", RegexOptions.Multiline)
        ElseIf contenido_archivo_anclaje.Contains(Nombre & "=") = True Then
            contenido_archivo_anclaje = contenido_archivo_anclaje.Replace(Nombre & "=" & URL, "")
            contenido_archivo_anclaje = Regex.Replace(contenido_archivo_anclaje, "^\s+$[\r\n]*", "", RegexOptions.Multiline)
        Else
            MsgBox_Custom.AbrirMsgBox("Error", "No se pudo desanclar este item.", Me)
            Return Nothing
        End If

        For Each Item In Panel3.Controls
            If Item.text = Nombre Then Panel3.Controls.Remove(Item)
        Next

        File.WriteAllText("Archivos/Anclaje.PELLAREL", contenido_archivo_anclaje, System.Text.Encoding.UTF8)
    End Function

    Public Function InstanceCount(StringToSearch As String, StringToFind As String) As Long
        ' Returns the number of occurrences. For example, "a=b=c" with "=" gives 2. An empty
        ' search string gives 0.
        If Len(StringToFind) <> 0 Then InstanceCount = UBound(Split(StringToSearch, StringToFind))
    End Function

    ''' <summary>
    ''' Reads one shortcut per line in either "Name[PELLAREL_SEPARADOR_URL_ANCLAJE]URL" or "Name=URL"
    ''' form and adds a button for each valid one.
    ''' </summary>
    Public Function ActualizarArchivadoBarraNavegacion()
        If File.Exists("Archivos/Anclaje.PELLAREL") = True Then
            Dim DummyTxt As New TextBox
            DummyTxt.Text = File.ReadAllText("Archivos/Anclaje.PELLAREL", System.Text.Encoding.UTF8) 'Carga el contenido de anclaje.pellarel a lista items.
            For Each Item As String In DummyTxt.Lines
                Dim item_invalido As Boolean = False
                Dim nombre_a_analizar As String = "Desconocido"
                Dim url_a_analizar As String = "PELLAREL_NULL"

                'Primero comprobaremos si fue bien archvidado anteriormente 
                If (InstanceCount(Item, "=") = 1) And (Item.Contains("[PELLAREL_SEPARADOR_URL_ANCLAJE]") = False) Then
                    nombre_a_analizar = Item.Remove(Item.IndexOf("="))
                    url_a_analizar = Item.Remove(0, Item.IndexOf("=") + 1)
                End If

                'Primero comprobaremos si fue bien guardado y hay más de un "=" en el nombre
                If (InstanceCount(Item, "=") > 1) And (Item.Contains("[PELLAREL_SEPARADOR_URL_ANCLAJE]") = False) Then item_invalido = True

                'Si posee el reemplazo de "[PELLAREL_SEPARADOR_URL_ANCLAJE]" entonces es posible que se le cuele entre el nombre o la url.
                If Item.Contains("[PELLAREL_SEPARADOR_URL_ANCLAJE]") Then
                    nombre_a_analizar = Item.Remove(Item.IndexOf("[PELLAREL_SEPARADOR_URL_ANCLAJE]"))
                    ' The URL starts after "[PELLAREL_SEPARADOR_URL_ANCLAJE]". The split happens at the
                    ' first separator, and this form wins over the "=" form.
                    url_a_analizar = Item.Remove(0, Item.IndexOf("[PELLAREL_SEPARADOR_URL_ANCLAJE]") + "[PELLAREL_SEPARADOR_URL_ANCLAJE]".Length)
                End If

                'Si el nombre es desconocido y la url un identificador que no fue creado o un null entonces está roto.
                If (nombre_a_analizar = "Desconocido") And (url_a_analizar = "PELLAREL_NULL") Then item_invalido = True

                'Ahora comprobaremos si YA ESTA ANCLADO PARA NO DUPLICARLO
                For Each ItemMenu In Panel3.Controls
                    ' The name is compared with the text of every control in the panel, not only
                    ' shortcuts. This keeps a repeated refresh from adding duplicates.
                    If ItemMenu.text = nombre_a_analizar Then item_invalido = True
                Next
                'Terminamos la verificación de anclaje...
                If item_invalido = False Then

                    'LANZAMOS, ya está verificado que está bien, está bien formateado y no está repetido ante nosotros.
                    Dim visto_item_verificador_anclaje As Boolean = False
                    If url_a_analizar.StartsWith("PELLAREL_LIST_BROWSE://") Then
                        visto_item_verificador_anclaje = True
                        Agregar_Item_BarraPrincipal(nombre_a_analizar, url_a_analizar, LogoResize(CrearImageText(WebUtility.HtmlDecode("&#xE24D;"), COLOR_ICONOS_GENERICOS, 25), 30, 30, 6))
                    End If
                    If url_a_analizar.StartsWith("PELLAREL_FOLDER_BROWSE://") Then
                        visto_item_verificador_anclaje = True
                        Agregar_Item_BarraPrincipal(nombre_a_analizar, url_a_analizar, LogoResize(CrearImageText(WebUtility.HtmlDecode("&#xE2C7;"), COLOR_ICONOS_GENERICOS, 25), 30, 30, 6))
                    End If
                    If url_a_analizar.StartsWith("PELLAREL_PLUGIN") Then
                        visto_item_verificador_anclaje = True
                        Agregar_Item_BarraPrincipal(nombre_a_analizar, url_a_analizar, LogoResize(CrearImageText(WebUtility.HtmlDecode("&#xE157;"), COLOR_ICONOS_GENERICOS, 25), 30, 30, 6))
                    End If
                    ' Any other "PELLAREL_" prefix gets the generic icon. This check must stay after
                    ' the more specific prefixes above, or it would take their items.
                    If visto_item_verificador_anclaje = False And url_a_analizar.StartsWith("PELLAREL_") Then
                        visto_item_verificador_anclaje = True
                        Agregar_Item_BarraPrincipal(nombre_a_analizar, url_a_analizar, LogoResize(CrearImageText(WebUtility.HtmlDecode("&#xE322;"), COLOR_ICONOS_GENERICOS, 25), 30, 30, 6))
                    End If

                    'SI NO FUE ANALIZADO CON LOS CLAUSULA DE GUARDIA ENTONCES SE ANCLA COMO WEB.
                    If visto_item_verificador_anclaje = False Then
                        Agregar_Item_BarraPrincipal(nombre_a_analizar, url_a_analizar, LogoResize(CrearImageText(WebUtility.HtmlDecode("&#xE038;"), COLOR_ICONOS_GENERICOS, 25), 30, 30, 6))
                    End If

                End If
            Next
            DummyTxt.Dispose()
        End If
    End Function

    ''' <summary>
    ''' Truncates instead of rounding, first at a comma and then at a dot. For example, "12,7" gives
    ''' "12", "-3.9" gives "-3", and "1.234,5" gives "1".
    ''' </summary>
    Public Function RedondearNumero(INPUT As String) As String
        Dim resultado As String = INPUT
        If resultado.Contains(",") Then resultado = resultado.Remove(resultado.IndexOf(","))
        If resultado.Contains(".") Then resultado = resultado.Remove(resultado.IndexOf("."))
        Return resultado
    End Function

End Class
