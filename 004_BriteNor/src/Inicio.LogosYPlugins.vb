' Loads the logos of list items in the background and drives external plugins through a helper
' process. The logo worker walks the viewer's buttons, downloads or reads each external logo, puts
' it on the button at item size and stores its position in the viewer tag so that a later run
' resumes there. The plugin worker either rebuilds the list of installed plugins or sends a
' command to the active plugin through IniciarPluginsParserOutput. The output handler fills the
' shared DEVOLUCION_PLUGINS_PARSER_* fields, and the waiting loop reads them. The reply is then
' handled as a playlist, an EPG file, a message or an item click, and the *_THREADSAFE wrappers
' reach the UI thread through Invoke.
Imports System.Threading
Imports System.IO.Compression
Imports System.Security.Cryptography
Imports System.Text

Partial Public Class Inicio
    Inherits Form

    Private Sub BW_DescargaLogos_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BW_DescargaLogos.DoWork
        ' On Error Resume Next continues at the next statement after any failure, such as a failed
        ' download, an unreadable image or a missing file, so one bad logo does not stop the loop.
        On Error Resume Next
        Dim Cache_Logos As String = Leer_Settings(url_trabajo_app & "/Archivos/Opciones.PELLAREL", "PELLAREL_SAVE_EXT_LOGOS")
        Dim Logos_Descarga_Activada As String = Leer_Settings(url_trabajo_app & "/Archivos/Opciones.PELLAREL", "PELLAREL_EXT_LOGOS")
        ' By default the buttons are walked from last to first, and FLOW mode walks them from
        ' first to last. With 10 controls, the default run is 9 down to 0 and FLOW is 0 up to 9.
        Dim startln As Integer = VisorListasPublico.Controls.Count - 1
        Dim endln As Integer = 0
        Dim cyclestep As Integer = -1

        If VisorListasPublico.MODO = "FLOW" Then
            startln = 0
            endln = VisorListasPublico.Controls.Count - 1
            cyclestep = 1
        End If

        ' The resume point is the value stored at the end of each iteration below. In FLOW mode it
        ' is stored as Count - index. With 10 controls and index 3 last stored, the value is 7,
        ' and the loop restarts at 10 - 7 = 3, so that item is processed again.
        If String.IsNullOrEmpty(Leer_TAG_Item(VisorListasPublico.Tag, "LOGO_POSICION_ACTUAL")) = False Then
            If VisorListasPublico.MODO = "FLOW" Then
                startln = VisorListasPublico.Controls.Count - Leer_TAG_Item(VisorListasPublico.Tag, "LOGO_POSICION_ACTUAL")
            Else
                startln = Leer_TAG_Item(VisorListasPublico.Tag, "LOGO_POSICION_ACTUAL")
            End If
        End If

        For index = startln To endln Step cyclestep

            Dim Logo As String = Leer_TAG_Item(VisorListasPublico.Controls(index).Tag, "IMAGEN")

            ' Cache_Logos is never reset inside the loop. Once one item disables image storage,
            ' every later item in this run is also left uncached.
            If Leer_TAG_Item(VisorListasPublico.Controls(index).Tag, "ALMACENAR_IMAGEN") = "Deshabilitado" Then
                Cache_Logos = "Deshabilitado"
            End If

            If String.IsNullOrEmpty(Logo) Then
                Logo = ""
            End If

            If Logo.StartsWith("LOGO_EXTERNO://") Then

                Logo = Logo.Remove(0, Logo.IndexOf("://") + 3)

                Dim Requiere_Descarga As Boolean = False

                ' Only http and https values are downloaded. Any other value is treated as a file
                ' name under the Logos folder.
                If Logo.ToLower().StartsWith("http://") Or Logo.ToLower().StartsWith("https://") Then
                    Requiere_Descarga = True
                End If


                ' The cache file is named by the MD5 of the URL, so the same URL maps to the same
                ' file on every run. When downloads are disabled, an http logo keeps
                ' Requiere_Descarga True and is skipped.
                If Requiere_Descarga And Logos_Descarga_Activada = "Habilitado" Then
                    Dim ExternalLogoCacheFolder As String = url_trabajo_app & "/Logos/Externos"
                    Dim ExternalLogoCacheFile As String = ExternalLogoCacheFolder & "/" & GetMD5Hash(Logo) & ".jpg"
                    IO.Directory.CreateDirectory(ExternalLogoCacheFolder)

                    ' An existing cache file means no download. The local branch below loads it
                    ' instead.
                    If Not IO.File.Exists(ExternalLogoCacheFile) Then
                        Using LogoStream As New IO.MemoryStream(Descargador_Logos.DownloadData(Logo))
                            Dim LogoResource As New Bitmap(LogoStream)

                            ' With caching on, the image is saved and then loaded back by the
                            ' local branch below, because Requiere_Descarga becomes False. With
                            ' caching off, it goes onto the button directly and is never written
                            ' to disk.
                            If Cache_Logos = "Habilitado" Then
                                LogoResource.Save(ExternalLogoCacheFile)
                                Logo = ExternalLogoCacheFile
                                Requiere_Descarga = False
                            Else
                                CType(VisorListasPublico.Controls(index), Button).Image = New Bitmap(LogoResize(LogoResource, TAMAÑO_ITEMS, TAMAÑO_ITEMS, 6))
                            End If
                            LogoResource.Dispose()
                        End Using


                    Else
                        Logo = ExternalLogoCacheFile
                        Requiere_Descarga = False
                    End If


                End If

                ' This branch is reached for plain local names, existing cache files and downloads
                ' that were just saved.
                If Requiere_Descarga = False Then
                    ' Relative names are resolved under Logos. "canal.png" becomes url_trabajo_app
                    ' & "/Logos/canal.png".
                    If Logo.StartsWith(url_trabajo_app) = False Then Logo = url_trabajo_app & "/Logos/" & Logo
                    Dim LogoFileInfo As New IO.FileInfo(Logo)
                    Dim LogoLength As Long = LogoFileInfo.Length

                    ' A file shorter than 2 bytes is deleted instead of loaded. For an external
                    ' logo, the next run then finds no cache file and downloads it again.
                    If LogoLength < 2 Then
                        LogoFileInfo.Delete()
                    Else
                        Using Logostreambase As New IO.FileStream(Logo, IO.FileMode.Open)
                            Dim Logobase As New Bitmap(Logostreambase)
                            CType(VisorListasPublico.Controls(index), Button).Image = New Bitmap(LogoResize(Logobase, TAMAÑO_ITEMS, TAMAÑO_ITEMS, 6))
                            Logobase.Dispose()
                        End Using
                    End If

                    LogoFileInfo = Nothing

                End If
            End If

            ' The position is saved after every item, so a restarted worker continues from here
            ' and does not begin again.
            If VisorListasPublico.MODO = "FLOW" Then
                Agregar_TAG_Item(VisorListasPublico.Tag, "LOGO_POSICION_ACTUAL", VisorListasPublico.Controls.Count - index)
            Else
                Agregar_TAG_Item(VisorListasPublico.Tag, "LOGO_POSICION_ACTUAL", index)
            End If


        Next
        ' When the loop finishes, the Requisador_DescargaLogos timer is disabled on the UI thread.
        Me.Invoke(New dlgTimerEnable(AddressOf TimerEnable), Requisador_DescargaLogos, False)
    End Sub
    ''' <summary>
    ''' Hashes the UTF-8 bytes of the input and writes each of the 16 bytes as two upper-case hex
    ''' digits (byte 10 gives "0A"), which yields a 32-character name used for logo cache files.
    ''' </summary>
    Public Shared Function GetMD5Hash(ByVal theInput As String) As String

        Using hasher As MD5 = MD5.Create()

            Dim dbytes As Byte() = hasher.ComputeHash(Encoding.UTF8.GetBytes(theInput))

            Dim sBuilder As New StringBuilder()

            For i As Integer = 0 To dbytes.Length - 1

                sBuilder.Append(dbytes(i).ToString("X2"))

            Next i

            Return sBuilder.ToString()

        End Using

    End Function
    ''' <summary>
    ''' Sets the text colour of two panels and two tool strips from ObtenerColorOpuesto of their
    ''' current backgrounds, so it must run after those backgrounds change.
    ''' </summary>
    Public Sub Actualizar_Color_Textos()
        Panel1.ForeColor = ObtenerColorOpuesto(Panel1.BackColor)
        Panel4.ForeColor = ObtenerColorOpuesto(Panel4.BackColor)
        ToolStrip1.ForeColor = ObtenerColorOpuesto(ToolStrip1.BackColor)
        toolstrip3.ForeColor = ObtenerColorOpuesto(toolstrip3.BackColor)
    End Sub

    ''' <summary>
    ''' Invoke blocks the calling worker until ItemLista_Fake_Click has finished on the UI thread.
    ''' </summary>
    Public Sub ItemLista_Fake_Click_THREADSAFE(titulo As String, url As String, eventomouse As MouseEventArgs)
        Me.Invoke(New MethodInvoker(Sub()
                                        ItemLista_Fake_Click(titulo, url, eventomouse)
                                    End Sub))

    End Sub

    ''' <summary>
    ''' Moves a loose plugin file into Plugins/&lt;NAME&gt;/ and returns the path of the installed
    ''' Plugin.exe or Plugin.dll. It returns "" when the file does not exist or its extension is not
    ''' .dll, .exe or .zip, and the extension check ignores case.
    ''' </summary>
    Private Function Instalar_Plugin(Ruta As String, Optional ESTABLECER_PLUGIN_ACTIVO_RUTA As Boolean = False) As String

        Dim Detectado As String = ""

        If IO.File.Exists(Ruta) Then
            If Ruta.ToLower.EndsWith(".dll") Then
                ' The folder name is the text after the last "PELLAREL_PLUGIN_",
                ' upper-cased and without its extension. For example, "PELLAREL_PLUGIN_tv_es.dll"
                ' installs as Plugins\TV_ES\Plugin.dll and replaces any file already there. Ruta
                ' must contain that prefix.
                Dim Rutadestino As String = url_trabajo_app & "/Plugins/" & Ruta.Remove(0, Ruta.LastIndexOf("PELLAREL_PLUGIN_") + "PELLAREL_PLUGIN_".Length).ToUpper.Replace(".DLL", "")
                IO.Directory.CreateDirectory(Rutadestino)
                My.Computer.FileSystem.MoveFile(Ruta, Rutadestino & "/Plugin.dll", True)
                Detectado = Rutadestino & "/Plugin.dll"
            End If
            If Ruta.ToLower.EndsWith(".exe") Then
                ' Uses the same folder naming as the .dll branch, and the file is stored as
                ' Plugin.exe.
                Dim Rutadestino As String = url_trabajo_app & "/Plugins/" & Ruta.Remove(0, Ruta.LastIndexOf("PELLAREL_PLUGIN_") + "PELLAREL_PLUGIN_".Length).ToUpper.Replace(".EXE", "")
                IO.Directory.CreateDirectory(Rutadestino)
                My.Computer.FileSystem.MoveFile(Ruta, Rutadestino & "/Plugin.exe", True)
                Detectado = Rutadestino & "/Plugin.exe"
            End If

            ' The archive is extracted into the folder and then deleted. If the folder then holds
            ' Plugin.exe, Plugin.dll is removed so that the exe wins; otherwise the returned path
            ' is Plugin.dll whether or not the archive held one.
            If Ruta.ToLower.EndsWith(".zip") Then
                Dim Rutadestino As String = url_trabajo_app & "/Plugins/" & Ruta.Remove(0, Ruta.LastIndexOf("PELLAREL_PLUGIN_") + "PELLAREL_PLUGIN_".Length).ToUpper.Replace(".ZIP", "")
                IO.Directory.CreateDirectory(Rutadestino)
                DescomprimirArchivoZIP(Ruta, Rutadestino)
                IO.File.Delete(Ruta)
                Dim exe As String = Rutadestino & "/Plugin.exe"
                Dim dll As String = Rutadestino & "/Plugin.dll"

                If IO.File.Exists(exe) Then
                    BorrarSiExiste(dll)
                    Detectado = exe
                Else
                    Detectado = dll
                End If

            End If
        End If

        ' Only a non-empty result replaces PLUGIN_ACTIVO_RUTA, so a missing file leaves the active
        ' path as it was.
        If ESTABLECER_PLUGIN_ACTIVO_RUTA Then
            If String.IsNullOrEmpty(Detectado) = False Then
                PLUGIN_ACTIVO_RUTA = Detectado
            End If
        End If


        Return Detectado

    End Function

    Private Function Desinstalar_Plugin(NOMBRE_CORTO_PLUGIN As String)

        Dim Texto = NOMBRE_CORTO_PLUGIN
        Texto = Texto.Remove(0, Texto.IndexOf("PELLAREL_PLUGIN_") + "PELLAREL_PLUGIN_".Length)
        Texto = Texto.Replace("://INICIO://SAFE", "")
        Texto = url_trabajo_app & "/Plugins/" & Texto
        If IO.Directory.Exists(Texto) Then
            IO.Directory.Delete(Texto, True)
        Else
            ' The message shows only the last path segment with underscores as spaces, for example
            ' "TV ES".
            Dim Textomsgbox = Texto
            Textomsgbox = Textomsgbox.Replace("/", "\")
            Textomsgbox = Textomsgbox.Remove(0, Textomsgbox.LastIndexOf("\") + 1)
            Textomsgbox = Textomsgbox.Replace("_", " ")
            ItemLista_Fake_Click_THREADSAFE("PELLAREL Testing", "PELLAREL_MSGBOX://El plugin solicitado (" & Textomsgbox & ") no esta instalado.", New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
        End If
    End Function
    ''' <summary>
    ''' Returns "" for a missing file, so callers can compare against an empty string.
    ''' </summary>
    Public Function LeerSiExiste(ruta As String)
        If IO.File.Exists(ruta) Then
            Return IO.File.ReadAllText(ruta, Encoding.UTF8)

        End If
        Return ""
    End Function

    ''' <summary>
    ''' Runs the helper with the plugin path and action and blocks until a reply is ready. Because
    ''' the helper is held in a single field, any previous one is killed and disposed first. Each
    ''' Try ignores failures, such as a helper that has already exited.
    ''' </summary>
    Public Function IniciarPluginsParserOutput(PLUGIN_RUTA As String, PLUGIN_ACCION As String)

        Try
            PLUGINS_PARSER_PROCESS.Kill()
        Catch
        End Try

        Try
            PLUGINS_PARSER_PROCESS.Dispose()
        Catch
        End Try
        processOutput = New StringBuilder()
        PLUGINS_PARSER_PROCESS = New Process
        With PLUGINS_PARSER_PROCESS
            .EnableRaisingEvents = True
            With .StartInfo
                .StandardOutputEncoding = System.Text.Encoding.UTF8
                .StandardErrorEncoding = System.Text.Encoding.UTF8
                .FileName = "Archivos/" & "PELLAREL_PLUGINS_PARSER.exe"
                ' Both values are wrapped in Chr(34), for example -LOCATION="…/Plugin.dll"
                ' -ACTION="GET_CURRENT_PELLAREL_PLUGIN_NAME".
                .Arguments = "-LOCATION=" & Chr(34) & PLUGIN_RUTA & Chr(34) & " -ACTION=" & Chr(34) & PLUGIN_ACCION & Chr(34)
                .RedirectStandardOutput = True
                .RedirectStandardError = True
                .RedirectStandardInput = True
                .UseShellExecute = False
                .WindowStyle = ProcessWindowStyle.Hidden
                .CreateNoWindow = True
            End With
            ' Standard output and standard error go to the same handler, so tags are recognised on
            ' either stream.
            AddHandler .ErrorDataReceived, (AddressOf PluginsParserOutputHandler)
            AddHandler .OutputDataReceived, (AddressOf PluginsParserOutputHandler)

            ' These fields are reset before Start, so the wait loop cannot see the previous call's
            ' result.
            DEVOLUCION_PLUGINS_PARSER_READY = False
            DEVOLUCION_PLUGINS_PARSER_STRING = ""
            DEVOLUCION_PLUGINS_PARSER_STATUS = ""

            .Start()
            ' Asynchronous line reading needs the redirects above and can only begin after Start.
            .BeginErrorReadLine()
            .BeginOutputReadLine()

        End With

        ' There is no timeout here. The loop ends after the handler sees a name line or a closing
        ' response tag, or once the helper has exited and its output has been read. It must run
        ' off the UI thread, because the handler's exit request goes through Invoke and would wait
        ' forever on a blocked UI thread.
        While DEVOLUCION_PLUGINS_PARSER_READY = False
            ' WaitForExit(100) checks every 100 ms. After exit, the parameterless WaitForExit also
            ' waits for the redirected output to be fully read, so the last lines reach the
            ' handler before the result is returned.
            If PLUGINS_PARSER_PROCESS.WaitForExit(100) Then
                PLUGINS_PARSER_PROCESS.WaitForExit()
                Exit While
            End If
        End While
        ' Returns "" if the helper exited without printing a name line or a response.
        Return DEVOLUCION_PLUGINS_PARSER_STRING

    End Function

    ''' <summary>
    ''' Called once per output line from both streams. At end of stream Data is Nothing, which is
    ''' turned into "".
    ''' </summary>
    Public Sub PluginsParserOutputHandler(sendingProcess As Process, outLine As DataReceivedEventArgs)
        On Error Resume Next
        Dim linea As String = outLine.Data

        If String.IsNullOrEmpty(linea) Then
            linea = ""
        End If

        ' This only cancels the current task on the UI thread. It does not mark the reply as
        ' ready.
        If linea.StartsWith("CURRENT_PELLAREL_PLUGIN_ASYNC_EXIT_REQUESTED") Then
            Cancelar_Tarea_THREADSAFE()
        End If

        ' Keeps the text after the prefix, replacing any earlier status.
        If linea.StartsWith("CURRENT_PELLAREL_PLUGIN_STATUS://") Then
            DEVOLUCION_PLUGINS_PARSER_STATUS = linea
            DEVOLUCION_PLUGINS_PARSER_STATUS = DEVOLUCION_PLUGINS_PARSER_STATUS.Replace("CURRENT_PELLAREL_PLUGIN_STATUS://", "")
        End If

        If linea.StartsWith("CURRENT_PELLAREL_PLUGIN_NAME://") Then
            DEVOLUCION_PLUGINS_PARSER_STRING = linea
            DEVOLUCION_PLUGINS_PARSER_STRING = DEVOLUCION_PLUGINS_PARSER_STRING.Replace("CURRENT_PELLAREL_PLUGIN_NAME://", "")
            DEVOLUCION_PLUGINS_PARSER_READY = True
        End If

        ' Collecting begins at the line that starts with the opening tag. After that the result
        ' itself starts with the tag, so each later line is appended too, each followed by CRLF.
        If (linea.StartsWith("[CURRENT_PELLAREL_PLUGIN_RESPONSE]") Or DEVOLUCION_PLUGINS_PARSER_STRING.StartsWith("[CURRENT_PELLAREL_PLUGIN_RESPONSE]")) Then
            DEVOLUCION_PLUGINS_PARSER_STRING &= linea & vbCrLf
        End If

        ' Both tags and the final CRLF are stripped. The lines
        ' "[CURRENT_PELLAREL_PLUGIN_RESPONSE]#EXTM3U", "a" and "b[/CURRENT_PELLAREL_PLUGIN_RESPONSE]" return
        ' "#EXTM3U", "a" and "b" joined by CRLF.
        If linea.EndsWith("[/CURRENT_PELLAREL_PLUGIN_RESPONSE]") Then
            DEVOLUCION_PLUGINS_PARSER_STRING = DEVOLUCION_PLUGINS_PARSER_STRING.Replace("[CURRENT_PELLAREL_PLUGIN_RESPONSE]", "")
            DEVOLUCION_PLUGINS_PARSER_STRING = DEVOLUCION_PLUGINS_PARSER_STRING.Replace("[/CURRENT_PELLAREL_PLUGIN_RESPONSE]", "")
            ' Removes the CRLF added after the closing line. A one-line reply "[…]x[/…]" gives
            ' "x".
            DEVOLUCION_PLUGINS_PARSER_STRING = DEVOLUCION_PLUGINS_PARSER_STRING.Remove(DEVOLUCION_PLUGINS_PARSER_STRING.LastIndexOf(vbCrLf))
            DEVOLUCION_PLUGINS_PARSER_READY = True
            Exit Sub
        End If

    End Sub
    Private Sub BW_Plugins_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BW_Plugins.DoWork
        On Error Resume Next

        ' The command string comes from RunWorkerAsync, optionally carrying category and
        ' full-search markers.
        Dim Comando As String = e.Argument()
        Dim CATEGORIA_LISTA_ACTUAL_SELECCIONADA As Boolean = False
        Dim FULLSEARCH_LISTA_ACTUAL_SELECCIONADA As Boolean = False
        If Comando.Contains("[PELLAREL_LIST_SELECTED_CATEGORY]") Then
            CATEGORIA_LISTA_ACTUAL_SELECCIONADA = True
            ' Each value starts after its opening tag. The markers are stripped
            ' so the helper receives only the bare command, and their values are kept in the
            ' viewer tag.
            Dim CATEGORIA_ACTUAL As String = Comando.Remove(0, Comando.IndexOf("[PELLAREL_LIST_SELECTED_CATEGORY]") + "[PELLAREL_LIST_SELECTED_CATEGORY]".Length)
            ' Example:
            ' "CMD[PELLAREL_LIST_SELECTED_CATEGORY]Deportes[/PELLAREL_LIST_SELECTED_CATEGORY]"
            ' stores "Deportes" and leaves Comando as "CMD".
            CATEGORIA_ACTUAL = CATEGORIA_ACTUAL.Remove(CATEGORIA_ACTUAL.IndexOf("[/PELLAREL_LIST_SELECTED_CATEGORY]"))
            Agregar_TAG_Item(VisorListasPublico.Tag, "CATEGORIA_LISTA_ACTUAL_SELECCIONADA", CATEGORIA_ACTUAL)

            Comando = Comando.Replace("[PELLAREL_LIST_SELECTED_CATEGORY]" & CATEGORIA_ACTUAL & "[/PELLAREL_LIST_SELECTED_CATEGORY]", "")
        End If

        ' The full-search marker is extracted and stripped in the same way as the category marker.
        If Comando.Contains("[PELLAREL_LIST_SELECTED_FULLSEARCH]") Then
            FULLSEARCH_LISTA_ACTUAL_SELECCIONADA = True
            Dim FULLSEARCH_ACTUAL As String = Comando.Remove(0, Comando.IndexOf("[PELLAREL_LIST_SELECTED_FULLSEARCH]") + "[PELLAREL_LIST_SELECTED_FULLSEARCH]".Length)
            FULLSEARCH_ACTUAL = FULLSEARCH_ACTUAL.Remove(FULLSEARCH_ACTUAL.IndexOf("[/PELLAREL_LIST_SELECTED_FULLSEARCH]"))
            Agregar_TAG_Item(VisorListasPublico.Tag, "FULLSEARCH_LISTA_ACTUAL_SELECCIONADA", FULLSEARCH_ACTUAL)

            Comando = Comando.Replace("[PELLAREL_LIST_SELECTED_FULLSEARCH]" & FULLSEARCH_ACTUAL & "[/PELLAREL_LIST_SELECTED_FULLSEARCH]", "")

        End If

        ' The two shared flags are copied and cleared, so each applies to this run only.
        Dim ACCION_AVANZADA As Boolean = False
        If ACCIONES_AVANZADAS_PLUGIN Then
            ACCIONES_AVANZADAS_PLUGIN = False
            ACCION_AVANZADA = True
        End If
        Dim EPG_BUTTON_ACCION As Boolean = False
        If EPG_BUTTON_ACCION_PLUGIN Then
            EPG_BUTTON_ACCION_PLUGIN = False
            EPG_BUTTON_ACCION = True
        End If

        ' LISTAR_PLUGINS builds an M3U list of installed plugins here and does not call any
        ' plugin.
        If Comando = "LISTAR_PLUGINS" Then

            'Instalar plugins

            Dim Plugins_Sueltos As String() = IO.Directory.GetFiles(url_trabajo_app & "/Plugins/", "PELLAREL_PLUGIN_*", IO.SearchOption.TopDirectoryOnly)

            ' Loose PELLAREL_PLUGIN_ files in the Plugins root are moved into their folders first, so
            ' the listing below sees them.
            For Each Archivo In Plugins_Sueltos
                Instalar_Plugin(Archivo, False)
            Next

            Dim lista_temporal As String = "#EXTM3U" & Chr(13) & Chr(10)

            Dim Mostrar_Ocultos As String = Leer_Settings_THREADSAFE("Archivos/" & "Opciones.PELLAREL", "MOSTRAR_PLUGINS_OCULTOS")

            ' Each subfolder of Plugins is one plugin. If it holds Plugin.exe, its Plugin.dll is
            ' deleted, so the exe is used.
            Dim PluginsINSTALADOS As String() = IO.Directory.GetDirectories(url_trabajo_app & "/Plugins/", "*", IO.SearchOption.TopDirectoryOnly)

            For Each Plugin In PluginsINSTALADOS

                Dim RutaEjecutable As String = ""

                If IO.File.Exists(Plugin & "/Plugin.exe") Then
                    BorrarSiExiste(Plugin & "/Plugin.dll")

                    RutaEjecutable = Plugin & "/Plugin.exe"
                Else
                    RutaEjecutable = Plugin & "/Plugin.dll"
                End If

                ' Folders with neither executable are left out of the list.
                If IO.File.Exists(RutaEjecutable) Then

                    Dim NOMBRE_DIRECTORIO As String = Plugin.Remove(0, Plugin.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)

                    Dim Plugin_Detectado As String = ""
                    Dim Plugin_NameCache As String = Plugin & "/PLUGIN_NAME.txt"
                    Dim Plugin_LastWriteUTC As String = Plugin & "/PLUGIN_LASTWRITE.txt"

                    Dim LastWriteUTC As String = LeerSiExiste(Plugin_LastWriteUTC)

                    ' The saved UTC write time is compared as text. A changed executable clears
                    ' the name cache and stores the new time, which forces the name to be asked
                    ' for again.
                    If Object.Equals(IO.File.GetLastWriteTimeUtc(RutaEjecutable).ToString, LastWriteUTC) = False Then
                        BorrarSiExiste(Plugin_NameCache)
                        IO.File.WriteAllText(Plugin_LastWriteUTC, IO.File.GetLastWriteTimeUtc(RutaEjecutable), Encoding.UTF8)
                    End If

                    If IO.File.Exists(Plugin_NameCache) Then
                        Plugin_Detectado = IO.File.ReadAllText(Plugin_NameCache, Encoding.UTF8)
                    Else
                        ' The name returned by the helper is cached even when empty. An unnamed
                        ' plugin therefore stays unnamed, without asking the helper again, until
                        ' its executable changes.
                        Plugin_Detectado = IniciarPluginsParserOutput(RutaEjecutable, "GET_CURRENT_PELLAREL_PLUGIN_NAME")
                        IO.File.WriteAllText(Plugin_NameCache, Plugin_Detectado, Encoding.UTF8)
                        PLUGINS_PARSER_PROCESS.Kill()
                    End If


                    If String.IsNullOrEmpty(Plugin_Detectado) = False Then
                        Dim NOMBRE_CORTO = "PELLAREL_PLUGIN_" & NOMBRE_DIRECTORIO
                        lista_temporal &= "#EXTINF:-1 tvg-logo=" & Chr(34) & "PELLAREL_INTERNAL_LOGO://Picturebox15" & Chr(34) & "," & Plugin_Detectado & vbCrLf & NOMBRE_CORTO & "://INICIO://SAFE" & vbCrLf
                    Else
                        ' Unnamed plugins are listed only when MOSTRAR_PLUGINS_OCULTOS is
                        ' "Habilitado". Folder TV_ES appears as "TV ES (OCULTO)".
                        If Mostrar_Ocultos = "Habilitado" Then
                            Plugin_Detectado = (NOMBRE_DIRECTORIO & " (OCULTO)")
                            Plugin_Detectado = Plugin_Detectado.Replace("_", " ")
                            Dim NOMBRE_CORTO = "PELLAREL_PLUGIN_" & NOMBRE_DIRECTORIO
                            lista_temporal &= "#EXTINF:-1 tvg-logo=" & Chr(34) & "PELLAREL_INTERNAL_LOGO://Picturebox17" & Chr(34) & "," & Plugin_Detectado & vbCrLf & NOMBRE_CORTO & "://INICIO://SAFE" & vbCrLf
                        End If
                    End If

                End If

            Next
            reproductor_esta_cargando = False


            ' The list is written to the current temporary list file, and BW_CargarCodigo_Lista
            ' loads it.
            Dim FicheroTemporal As String = Obtener_PELLAREL_TMP_LIST_ACTUAL()

            IO.File.WriteAllText(FicheroTemporal, lista_temporal, Encoding.UTF8)

            BW_CargarCodigo_Lista.RunWorkerAsync(FicheroTemporal)
            Exit Sub
        End If


        ' The plugin status tag and its timer stay active while the plugin runs, and both are
        ' reset after the reply.
        toolstriplabel5.Tag = "PLUGIN_STATE"
        Me.Invoke(New dlgTimerEnable(AddressOf TimerEnable), Requisador_VisorEstadoPlugins, True)
        ' Base is the active plugin's folder. ".../Plugins/TV_ES/Plugin.dll" gives Base
        ' ".../Plugins/TV_ES", and the calls below use the name TV_ES.
        Dim Base As String = PLUGIN_ACTIVO_RUTA.Remove(PLUGIN_ACTIVO_RUTA.LastIndexOf("/"))
        ' Any PELLAREL_PLUGIN_ file for the active plugin's folder that was dropped into Plugins is
        ' installed first. The .zip is tried last, so when several exist its result becomes the
        ' active path.
        Instalar_Plugin(url_trabajo_app & "/Plugins/PELLAREL_PLUGIN_" & Base.Remove(0, Base.LastIndexOf("/") + 1) & ".dll", True)
        Instalar_Plugin(url_trabajo_app & "/Plugins/PELLAREL_PLUGIN_" & Base.Remove(0, Base.LastIndexOf("/") + 1) & ".exe", True)
        Instalar_Plugin(url_trabajo_app & "/Plugins/PELLAREL_PLUGIN_" & Base.Remove(0, Base.LastIndexOf("/") + 1) & ".zip", True)

        ' The message drops the file name and shows the folder, with underscores as spaces.
        If IO.File.Exists(PLUGIN_ACTIVO_RUTA) = False Then
            CambiarVisibilidadObjeto_THREADSAFE(toolstrip3, False)
            reproductor_esta_cargando = False
            Dim Textomsgbox = PLUGIN_ACTIVO_RUTA
            Textomsgbox = Textomsgbox.Replace("/", "\")
            Textomsgbox = Textomsgbox.Remove(Textomsgbox.LastIndexOf("\"))
            Textomsgbox = Textomsgbox.Remove(0, Textomsgbox.LastIndexOf("\") + 1)
            Textomsgbox = Textomsgbox.Replace("_", " ")
            ItemLista_Fake_Click_THREADSAFE("PELLAREL Testing", "PELLAREL_MSGBOX://El plugin solicitado (" & Textomsgbox & ") no esta instalado.", New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
            Cancelar_Tarea_THREADSAFE()

            Exit Sub
        End If

        ' This worker blocks here until the helper prints a reply or exits.
        Dim RESPUESTA_PLUGIN = IniciarPluginsParserOutput(PLUGIN_ACTIVO_RUTA, Comando)

        Me.Invoke(New dlgTimerEnable(AddressOf TimerEnable), Requisador_VisorEstadoPlugins, False)
        toolstriplabel5.Tag = ""

        If String.IsNullOrEmpty(RESPUESTA_PLUGIN) Then
            CambiarVisibilidadObjeto_THREADSAFE(toolstrip3, False)
            reproductor_esta_cargando = False
            Exit Sub
        End If


        ' When [RESULTADO] tags are present, only the text between them is kept.
        ' "log[RESULTADO]x[/RESULTADO]" gives "x".
        If RESPUESTA_PLUGIN.Contains("[RESULTADO]") Then
            Dim TAG As String = "[RESULTADO]"
            RESPUESTA_PLUGIN = RESPUESTA_PLUGIN.Remove(0, RESPUESTA_PLUGIN.IndexOf(TAG) + TAG.Length)
            RESPUESTA_PLUGIN = RESPUESTA_PLUGIN.Remove(RESPUESTA_PLUGIN.IndexOf(TAG.Replace("[", "[/")))

        End If

        ' An advanced action sends a non-playlist reply as a right click on the last clicked item,
        ' and it refuses a reply that is a playlist.
        If ACCION_AVANZADA Then
            CambiarVisibilidadObjeto_THREADSAFE(toolstrip3, False)
            reproductor_esta_cargando = False
            If RESPUESTA_PLUGIN.Contains("#EXTM3U") = False Then
                ItemLista_Fake_Click_THREADSAFE(ultimo_item_lista_clickeado.text, RESPUESTA_PLUGIN, New MouseEventArgs(MouseButtons.Right, 0, 0, 0, 0))
            Else
                ItemLista_Fake_Click_THREADSAFE("Aviso", "PELLAREL_MSGBOX://Funcion no disponible en este enlace.", New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
            End If

            Exit Sub
        End If

        ' For the EPG button, a reply holding </programme> is written to a temporary EPG file, and
        ' BW_EPG loads it. XML_Reader is closed first. If BW_EPG is busy, the reply falls through
        ' to the handling below.
        If EPG_BUTTON_ACCION Then
            CambiarVisibilidadObjeto_THREADSAFE(toolstrip3, False)
            reproductor_esta_cargando = False

            If RESPUESTA_PLUGIN.Contains("</programme>") Then
                If BW_EPG.IsBusy = False Then

                    XML_Reader.Close()
                    IO.Directory.CreateDirectory(url_trabajo_app & "/EPG")
                    IO.File.WriteAllText(url_trabajo_app & "/EPG/" & "PELLAREL_TEMP_EPG_PLUGIN", RESPUESTA_PLUGIN, Encoding.UTF8)
                    BW_EPG.RunWorkerAsync(url_trabajo_app & "/EPG/" & "PELLAREL_TEMP_EPG_PLUGIN")
                    Exit Sub
                End If
            Else
                ' PELLAREL_MSGBOX responses fall through and are shown by the final branch. Anything
                ' else is refused here.
                If RESPUESTA_PLUGIN.StartsWith("PELLAREL_MSGBOX://") = False Then
                    ItemLista_Fake_Click_THREADSAFE("Aviso", "PELLAREL_MSGBOX://Funcion no disponible en este enlace.", New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
                    Exit Sub
                End If

            End If


        End If

        ' A playlist reply replaces the viewer contents. Indexing restarts at 0, the category and
        ' search filters are cleared unless this command set them, the item is added to history,
        ' and the list is loaded.
        If RESPUESTA_PLUGIN.Contains("#EXTM3U") Then

            Dim FicheroTemporal As String = Obtener_PELLAREL_TMP_LIST_ACTUAL()
            IO.File.WriteAllText(FicheroTemporal, RESPUESTA_PLUGIN, Encoding.UTF8)

            LimpiarVisordeListasTHREADSAFE()
            ultima_lista_clickeada_nombre = ultimo_item_lista_clickeado.text
            ULTIMA_PESTAÑA_CLICKEADA.Text = ultimo_item_lista_clickeado.text
            Agregar_TAG_Item(VisorListasPublico.Tag, "ULTIMA_LINEA_INDEXADA", 0)
            If CATEGORIA_LISTA_ACTUAL_SELECCIONADA = False Then Agregar_TAG_Item(VisorListasPublico.Tag, "CATEGORIA_LISTA_ACTUAL_SELECCIONADA", "")
            If FULLSEARCH_LISTA_ACTUAL_SELECCIONADA = False Then Agregar_TAG_Item(VisorListasPublico.Tag, "FULLSEARCH_LISTA_ACTUAL_SELECCIONADA", "")
            Agregar_Al_Historial(ultimo_item_lista_clickeado.text, Leer_TAG_Item(ultimo_item_lista_clickeado.tag, "URL"))

            BW_CargarCodigo_Lista.RunWorkerAsync(FicheroTemporal)
            CambiarVisibilidadObjeto_THREADSAFE(toolstrip3, False)
            reproductor_esta_cargando = False

        Else
            ' Any other reply is handed to a simulated left click as its URL. The title is the
            ' last clicked item's text, or "PELLAREL Testing" when that text is empty.
            CambiarVisibilidadObjeto_THREADSAFE(toolstrip3, False)
            reproductor_esta_cargando = False
            If String.IsNullOrEmpty(ultimo_item_lista_clickeado.text) = False Then
                ItemLista_Fake_Click_THREADSAFE(ultimo_item_lista_clickeado.text, RESPUESTA_PLUGIN, New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))

            Else
                ItemLista_Fake_Click_THREADSAFE("PELLAREL Testing", RESPUESTA_PLUGIN, New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
            End If
        End If


    End Sub
    ''' <summary>
    ''' Starts the download on the UI thread and returns Nothing without waiting for it to finish.
    ''' </summary>
    Public Function Descargador_HTML_DownloadFileAsync_THREADSAFE(URL As String, DESTINO As String)
        Me.Invoke(New MethodInvoker(
                  Sub()
                      Descargador_HTML.DownloadFileAsync(New Uri(URL), DESTINO)
                  End Sub))

        Return Nothing
    End Function

    ''' <summary>
    ''' Cancels by calling the handler for a left mouse-up on toolstriplabel5.
    ''' </summary>
    Public Function Cancelar_Tarea_THREADSAFE()
        Me.Invoke(New MethodInvoker(
                  Sub()
                      ToolStripLabel5_MouseUp(Nothing, New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
                  End Sub))

        Return Nothing
    End Function
    ''' <summary>
    ''' Invoke waits for the UI thread, so returnvalue is set before it is returned.
    ''' </summary>
    Public Function Leer_Settings_THREADSAFE(Ruta As String, Nombre As String) As String
        Dim returnvalue As String = ""
        Me.Invoke(New MethodInvoker(
                  Sub()
                      returnvalue = Leer_Settings(Ruta, Nombre)
                  End Sub))

        Return returnvalue
    End Function
    ''' <summary>
    ''' Runs the delegate on the UI thread and waits for it to finish.
    ''' </summary>
    Public Sub THREADSAFE_CALL(Funcion As MethodInvoker)
        Me.Invoke(Funcion)
    End Sub
End Class
