Imports System.IO.Compression
Imports Microsoft.Win32
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Net
Imports System.IO
Imports System.ComponentModel
Imports System.Threading

Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Net.Mail
Imports System.Runtime.CompilerServices
Partial Public Class Inicio
    Inherits System.Windows.Forms.Form

    Public VISORLISTASPUBLICO_BACKGROUNDIMAGE_ACTUAL As Bitmap

    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ToolStrip1 As System.Windows.Forms.Panel

#Region "Funciones de configuracion (Settings)"
    ''' <summary>
    ''' Looks up Nombre in the file at Ruta and returns its value. When the file is missing, or the
    ''' key is absent or has an empty value, the value from the built-in table below is handed to
    ''' Escribir_Settings and returned instead. A name found in neither place yields "".
    ''' </summary>
    Function Leer_Settings(ByVal Ruta As String, ByVal Nombre As String) As String

        ' Default table, one "NAME=value" per line. It is only consulted when the file gives no
        ' usable value. A key added here becomes readable with a default without touching existing
        ' settings files.
        Dim Archivo_Configuracion_Base As String = ""
        'Configuraciones Generales
        Archivo_Configuracion_Base &= "AUTO_UPDATES_LASTCHECK=01/01/1980" & vbNewLine
        Archivo_Configuracion_Base &= "AUTO_UPDATES_INTERVAL=1 semana" & vbNewLine
        Archivo_Configuracion_Base &= "MOSTRAR_PLUGINS_OCULTOS=Deshabilitado" & vbNewLine
        Archivo_Configuracion_Base &= "ULTIMA_CATEGORIA_VISITADA=Abrir fuente" & vbNewLine
        Archivo_Configuracion_Base &= "GLOBAL_PLAYBACK_QUALITY=La mas alta" & vbNewLine
        Archivo_Configuracion_Base &= "GLOBAL_DOWNLOAD_QUALITY=Preguntar (flexible)" & vbNewLine
        Archivo_Configuracion_Base &= "EJECUTAR_AL_INICIO=Deshabilitado" & vbNewLine
        Archivo_Configuracion_Base &= "CHANGE_PLAYER=MPV" & vbNewLine
        Archivo_Configuracion_Base &= "AUTOHISTORY_CLEAN=Deshabilitado" & vbNewLine
        Archivo_Configuracion_Base &= "ITEM_STYLE=Original" & vbNewLine
        Archivo_Configuracion_Base &= "ITEM_SIZE=Medio" & vbNewLine
        Archivo_Configuracion_Base &= "ITEM_SORTING=Original" & vbNewLine
        Archivo_Configuracion_Base &= "PELLAREL_GENERIC_ICONS_COLOR=Original" & vbNewLine
        Archivo_Configuracion_Base &= "PELLAREL_APP_COLOR=Original" & vbNewLine
        Archivo_Configuracion_Base &= "PELLAREL_BACKGROUND_IMAGE=Ninguna" & vbNewLine
        Archivo_Configuracion_Base &= "PELLAREL_BACKGROUND_IMAGE_LAYOUT=Escalado" & vbNewLine
        Archivo_Configuracion_Base &= "PELLAREL_ESTADO_INICIAL=Maximizado" & vbNewLine
        Archivo_Configuracion_Base &= "PELLAREL_EXT_STYLES=Habilitado" & vbNewLine
        Archivo_Configuracion_Base &= "PELLAREL_EXT_LOGOS=Habilitado" & vbNewLine
        Archivo_Configuracion_Base &= "PELLAREL_SAVE_EXT_LOGOS=Habilitado" & vbNewLine
        Archivo_Configuracion_Base &= "PELLAREL_EPG_PRIORITIZE_EPG_EMBED_URL=Habilitado" & vbNewLine
        Archivo_Configuracion_Base &= "PELLAREL_EPG_UPDATE_INTERVAL=Diaria" & vbNewLine
        Archivo_Configuracion_Base &= "PELLAREL_FORCE_EPG_IDS=Deshabilitado" & vbNewLine
        Archivo_Configuracion_Base &= "PELLAREL_INSTANCIA_UNICA_REPRODUCTOR=Deshabilitado" & vbNewLine
        Archivo_Configuracion_Base &= "PELLAREL_LIMPIAR_PROCESOS_AL_SALIR=Deshabilitado" & vbNewLine
        Archivo_Configuracion_Base &= "PELLAREL_AUTOAJUSTAR_BARRA_NAVEGACION=Habilitado" & vbNewLine
        Archivo_Configuracion_Base &= "PELLAREL_CAMBIAR_INDICADOR_CARGA=Nyan Cat" & vbNewLine
        Archivo_Configuracion_Base &= "PELLAREL_ANIMAR_INDICADOR_CARGA=Habilitado" & vbNewLine
        'Livestreamer
        Archivo_Configuracion_Base &= "LIVESTREAMER_HLS_HDS_SPEEDUP=Habilitado" & vbNewLine
        Archivo_Configuracion_Base &= "LIVESTREAMER_HLS_HDS_SEGMENTS_ATTEMPTS=Normal" & vbNewLine
        Archivo_Configuracion_Base &= "LIVESTREAMER_RAM_LIMIT=1/4" & vbNewLine
        'Reproductor MPV
        Archivo_Configuracion_Base &= "MPV_CACHE_HANDLE=Original" & vbNewLine
        Archivo_Configuracion_Base &= "MPV_FORCE_RECON=Deshabilitado" & vbNewLine
        Archivo_Configuracion_Base &= "MPV_SAFE_MODE=Deshabilitado" & vbNewLine
        Archivo_Configuracion_Base &= "MPV_ESTADO_INICIAL=Ventana" & vbNewLine
        Archivo_Configuracion_Base &= "MPV_ALWAYSONTOP=Deshabilitado" & vbNewLine
        Archivo_Configuracion_Base &= "MPV_TASKBARPROGRESS=Habilitado" & vbNewLine
        Archivo_Configuracion_Base &= "MPV_TITLEBAR=Visible" & vbNewLine
        Archivo_Configuracion_Base &= "MPV_ASPECT_RATIO=Original" & vbNewLine
        Archivo_Configuracion_Base &= "MPV_METODO_RECORTE=Letterbox" & vbNewLine
        Archivo_Configuracion_Base &= "MPV_VIDEO_DRIVER=Direct3D" & vbNewLine
        Archivo_Configuracion_Base &= "MPV_VIDEO_HWDEC=Deshabilitado" & vbNewLine
        Archivo_Configuracion_Base &= "OSD_VISIBILITY=Automatico" & vbNewLine
        Archivo_Configuracion_Base &= "OSD_VISUAL_STYLE=Box" & vbNewLine
        Archivo_Configuracion_Base &= "OSD_SCALE_SIZE=150%" & vbNewLine
        Archivo_Configuracion_Base &= "OSD_TRANSPARENCY=Normal" & vbNewLine


        Dim Archivo_Leido As String
        ' A missing file reads as empty text, so every lookup falls through to the defaults.
        If File.Exists(Ruta) Then
            Archivo_Leido = File.ReadAllText(Ruta, Encoding.UTF8)
        Else
            Archivo_Leido = ""
        End If

        ' The TextBox is used only for its Lines property, which splits the text on line breaks.
        Dim Lineas_Archivo As New TextBox
        Lineas_Archivo.Text = Archivo_Leido

        Dim Retornar As String = ""
        ' The loop never exits early, so if a key appears on several lines, the last one wins.
        For i As Integer = 0 To Lineas_Archivo.Lines.Count - 1
            ' The prefix includes "=", so looking up "ITEM_SIZE" does not match a line such as
            ' "ITEM_SIZE_X=…".
            If Lineas_Archivo.Lines(i).StartsWith(Nombre & "=") Then
                Retornar = Lineas_Archivo.Lines(i)
                ' Strips everything up to and including "NAME=". For example,
                ' "OSD_SCALE_SIZE=150%" leaves "150%".
                Retornar = Retornar.Remove(0, Retornar.IndexOf(Nombre & "=") + (Nombre & "=").Length)
            End If
        Next

        'Si el valor no existe devolver el default.
        If Retornar = "" Then


            'Escribir default value...
            Dim Lineas_A_Analizar() As String = Archivo_Configuracion_Base.Split({vbNewLine}, StringSplitOptions.None)
            ' Each table line is split at its first "=", so a default value may itself contain
            ' "=". Empty entries from the trailing newline are skipped.
            For Each sLine As String In Lineas_A_Analizar
                If Not String.IsNullOrEmpty(sLine) Then
                    Dim Parametro_Nombre As String = sLine.Remove(sLine.IndexOf("="))
                    Dim Parametro_Valor As String = sLine.Remove(0, sLine.IndexOf("=") + 1)
                    If Not String.IsNullOrEmpty(Parametro_Nombre) Then
                        ' Only the requested key is written back. Other missing keys are filled in
                        ' lazily when they are first read.
                        If Parametro_Nombre = Nombre Then
                            Escribir_Settings(Ruta, Parametro_Nombre, Parametro_Valor)
                            Return Parametro_Valor
                        End If
                    End If
                End If
            Next


        End If

        Return Retornar
    End Function

#End Region

#Region "Procesos - Cerrar, Abrir, Etc. Todo lo relacionado con procesos."

    ''' <summary>
    ''' On Error Resume Next lets a failure in any shutdown step skip only that step. The process is
    ''' still torn down at the end.
    ''' </summary>
    Private Sub Inicio_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        On Error Resume Next
        ' This reads the settings through the absolute path built from url_trabajo_app, while the
        ' other readers here pass a relative path.
        Dim Estado_Clean_AppClose As String = Leer_Settings(url_trabajo_app & "/Archivos/Opciones.PELLAREL", "PELLAREL_LIMPIAR_PROCESOS_AL_SALIR")
        ' More than one control in Panel7 is taken to mean open tabs, so the user may cancel the
        ' close here.
        If Panel7.Controls.Count > 1 Then
            Dim preguntar_cerrado As DialogResult = MsgBox_YesNo_Custom.AbrirMsgBox("Aviso", "Se procedera a cerrar todas las pestañas abiertas." & vbNewLine & "¿Continuar?", Me)
            If preguntar_cerrado = Windows.Forms.DialogResult.No Then
                e.Cancel = True
                Exit Sub
            End If
        End If
        'Limpiar procesos si asi se desea.
        If Lista_Procesos_Reproduccion.Count > 0 And Estado_Clean_AppClose = "Deshabilitado" Then
            Dim DescartarProceso As DialogResult = MsgBox_YesNo_Custom.AbrirMsgBox("Aviso", "¿Limpiar procesos anexados de reproduccion?", Me)
            If DescartarProceso = Windows.Forms.DialogResult.Yes Then Estado_Clean_AppClose = "Habilitado"
        End If
        'Eliminar el Reproductor de la memoria y sus procesos anexos.
        MPV_Player.Kill()

        ' Livestreamer is stopped through CERRAR_PROCESO_SAFE_CTRL_C_BYPID before being disposed,
        ' while the player is simply killed.
        CERRAR_PROCESO_SAFE_CTRL_C_BYPID(Livestreamer.Id)
        Livestreamer.Dispose()
        Descargador_HTML.CancelAsync()
        Descargador_Logos.CancelAsync()

        ' The option's value and the earlier answer both end up in Estado_Clean_AppClose.
        If Estado_Clean_AppClose = "Habilitado" Then
            Finalizar_Todos_Los_EXE(url_trabajo_app & "/Archivos", False)
            Finalizar_Reproductor_Acual()
        End If
        ' ExitThread ends the message loop, and killing the current process then stops anything
        ' still running, so no later code in the app runs after this.
        Application.ExitThread()
        Process.GetCurrentProcess.Kill()
    End Sub

#Region "Requisadores para descargas de LiveStreamer, Reproducciones, YouTubeDL."

    ''' <summary>
    ''' Polls the Streamlink process. If it has exited, the loading bar is hidden, the timer is
    ''' stopped and an error is shown. While the process runs and no file exists at
    ''' ruta_guardado_actual, the loading bar stays visible.
    ''' </summary>
    Private Sub Requisador_Descarga_LiveStreamer_Tick(sender As Object, e As EventArgs) Handles Requisador_Descarga_LiveStreamer.Tick
        On Error Resume Next
        If Livestreamer.HasExited Then
            toolstrip3.Visible = False

            Requisador_Descarga_LiveStreamer.Stop()
            MsgBox_Custom.AbrirMsgBox("Error", "Error de descarga." & vbNewLine & "Es posible que el enlace tenga un problema.", Me)
            reproductor_esta_cargando = False
        Else
            ' Once the file exists this handler changes nothing more. The timer keeps ticking
            ' until the process exits.
            If Not File.Exists(ruta_guardado_actual) Then
                toolstrip3.Visible = True
                toolstriplabel5.Text = "Cargando Streamlink"

                reproductor_esta_cargando = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' A left click here is forwarded to the other label's MouseUp handler with a synthetic
    ''' left-button event, so both labels act the same.
    ''' </summary>
    Private Sub ToolStripLabel6_MouseUp(sender As Object, e As MouseEventArgs) Handles toolstriplabel6.MouseUp
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            ToolStripLabel5_MouseUp(Nothing, New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
        End If
    End Sub

#End Region

#End Region

#Region "Funciones generales de BriteNor"
#Region "Funciones con cambios visuales en los controles"
    ''' <summary>
    ''' Maps a named scheme to "PELLAREL_CUSTOM_COLOR_" plus an ARGB integer. Names it doesn't know
    ''' must already carry that prefix, or no colour is applied.
    ''' </summary>
    Public Function Cambiar_Color_Aplicacion(Esquema_Colores As String)
        If Esquema_Colores = "Original" Then Esquema_Colores = "PELLAREL_CUSTOM_COLOR_" & Color.FromArgb(100, 0, 50).ToArgb
        If Esquema_Colores = "Violeta" Then Esquema_Colores = "PELLAREL_CUSTOM_COLOR_" & Color.FromArgb(65, 0, 65).ToArgb
        If Esquema_Colores = "Rojo" Then Esquema_Colores = "PELLAREL_CUSTOM_COLOR_" & Color.FromArgb(65, 0, 0).ToArgb
        If Esquema_Colores = "Azul" Then Esquema_Colores = "PELLAREL_CUSTOM_COLOR_" & Color.FromArgb(0, 0, 35).ToArgb
        If Esquema_Colores = "Verde" Then Esquema_Colores = "PELLAREL_CUSTOM_COLOR_" & Color.FromArgb(0, 50, 0).ToArgb
        If Esquema_Colores = "Negro" Then Esquema_Colores = "PELLAREL_CUSTOM_COLOR_" & Color.FromArgb(5, 5, 5).ToArgb
        If Esquema_Colores.StartsWith("PELLAREL_CUSTOM_COLOR_") Then
            ' The text after the prefix is converted implicitly to the Integer ARGB value, which
            ' is negative for opaque colours.
            Dim Color_Bruto As Integer = Esquema_Colores.Remove(0, "PELLAREL_CUSTOM_COLOR_".Length)
            Dim Color_Para_Calculos As Color = Color.FromArgb(Color_Bruto)

            ' The list-viewer colour is the base colour with each channel raised by 10. For
            ' "Original", (100,0,50) gives (110,10,60).
            Dim VALOR_A_SUMAR As Integer = 10
            ' A channel that would pass 255 is first lowered by 10, so adding 10 back returns it
            ' to its own value. For example, R=250 becomes 240 and then 250, rather than
            ' overflowing.
            If Color_Para_Calculos.R + VALOR_A_SUMAR > 255 Then
                Color_Para_Calculos = Color.FromArgb(Color_Para_Calculos.R - VALOR_A_SUMAR, Color_Para_Calculos.G, Color_Para_Calculos.B)
            End If
            If Color_Para_Calculos.G + VALOR_A_SUMAR > 255 Then
                Color_Para_Calculos = Color.FromArgb(Color_Para_Calculos.R, Color_Para_Calculos.G - VALOR_A_SUMAR, Color_Para_Calculos.B)
            End If
            If Color_Para_Calculos.B + VALOR_A_SUMAR > 255 Then
                Color_Para_Calculos = Color.FromArgb(Color_Para_Calculos.R, Color_Para_Calculos.G, Color_Para_Calculos.B - VALOR_A_SUMAR)
            End If
            ' The three colours go to the left panel (base), the list viewer (lightened) and the
            ' bars, which use a fixed colour whatever the scheme.
            Accion_Cambiar_Color_Aplicacion(Color.FromArgb(Color_Bruto), Color.FromArgb(Color_Para_Calculos.R + VALOR_A_SUMAR, Color_Para_Calculos.G + VALOR_A_SUMAR, Color_Para_Calculos.B + VALOR_A_SUMAR), Color.FromArgb(180, 20, 60))
        End If
        'Elementos que no tienen handlers especiales para poder ser actualizados en C# y se actualizan forzosamente en vb.
        Application.DoEvents()
        Actualizar_Color_Textos()
    End Function
    ''' <summary>
    ''' Applies the three colours to the form's fixed panels and labels, the Descargas window, the
    ''' last clicked tab's parent and every control named "divisor_tab" under Panel7.
    ''' </summary>
    Public Function Accion_Cambiar_Color_Aplicacion(PanelIzquierdo As Color, VisorListas As Color, Barras As Color)
        ' Lets a failing line, for example when no tab has been clicked yet, skip just that
        ' assignment.
        On Error Resume Next
        Panel1.BackColor = PanelIzquierdo
        Panel3.BackColor = PanelIzquierdo
        Label4.BackColor = PanelIzquierdo
        Label5.BackColor = PanelIzquierdo
        Descargas.BackColor = PanelIzquierdo
        Me.BackColor = VisorListas
        Panel4.BackColor = VisorListas
        Panel8.BackColor = VisorListas
        ToolStrip1.BackColor = PanelIzquierdo
        toolstrip3.BackColor = Barras
        ' This member access is late-bound, so it only resolves at run time.
        ULTIMA_PESTAÑA_CLICKEADA.parent.backcolor = VisorListas
        For Each sControl As Control In Panel7.Controls.Find("divisor_tab", True)
            sControl.BackColor = VisorListas
        Next

    End Function
#End Region

#Region "Funciones relacionadas con el inicio del programa y su menejo/configuracion"

#End Region

#Region "Funciones relacionadas con el manejo de la barra lateral y visualizador de listas publico"
    ''' <summary>
    ''' Loads the background image named in the settings file, or clears it when the value is
    ''' "Ninguna". The bitmap is kept in VISORLISTASPUBLICO_BACKGROUNDIMAGE_ACTUAL as well as on the
    ''' panel.
    ''' </summary>
    Function Actualizar_BackgroundImage_VisorListasPublico()
        Dim _PELLAREL_BACKGROUND_IMAGE_FILE As String = Leer_Settings("Archivos/Opciones.PELLAREL", "PELLAREL_BACKGROUND_IMAGE")
        If Not _PELLAREL_BACKGROUND_IMAGE_FILE = "Ninguna" Then
            ' Setting BackColor to Nothing makes it Color.Empty, so the getter then reports the
            ' colour inherited from the parent.
            VisorListasPublico.BackColor = Nothing
            ' The setting holds a file path. Bitmap.FromFile keeps that file open for as long as
            ' the image lives.
            VISORLISTASPUBLICO_BACKGROUNDIMAGE_ACTUAL = Bitmap.FromFile(_PELLAREL_BACKGROUND_IMAGE_FILE)
            VisorListasPublico.BackgroundImage = VISORLISTASPUBLICO_BACKGROUNDIMAGE_ACTUAL
            ' The inherited colour is reapplied with alpha 200, letting the image show through a
            ' tint of it.
            VisorListasPublico.BackColor = Color.FromArgb(200, VisorListasPublico.BackColor.R, VisorListasPublico.BackColor.G, VisorListasPublico.BackColor.B)
        Else
            VisorListasPublico.BackColor = Nothing
            VISORLISTASPUBLICO_BACKGROUNDIMAGE_ACTUAL = Nothing
            VisorListasPublico.BackgroundImage = Nothing
        End If
    End Function
    ''' <summary>
    ''' Translates the stored layout name into the style string the panel's OnPaintBackground reads.
    ''' "Repetido" becomes TILE, "Ajustado" becomes STRETCH and "Escalado" becomes SCALE. Any other
    ''' value leaves the previous style, and the panel is repainted either way.
    ''' </summary>
    Function Actualizar_BackgroundImageLayout_VisorListasPublico()
        Dim _PELLAREL_BACKGROUND_IMAGE_LAYOUT_TYPE As String = Leer_Settings("Archivos/Opciones.PELLAREL", "PELLAREL_BACKGROUND_IMAGE_LAYOUT")
        'Su segmento en codigo necesario esta en el OnPaintBackground del panel.
        If _PELLAREL_BACKGROUND_IMAGE_LAYOUT_TYPE = "Repetido" Then
            VisorListasPublico.BACKGROUNDIMAGE_STYLE = "TILE"
        End If
        If _PELLAREL_BACKGROUND_IMAGE_LAYOUT_TYPE = "Ajustado" Then
            VisorListasPublico.BACKGROUNDIMAGE_STYLE = "STRETCH"
        End If
        If _PELLAREL_BACKGROUND_IMAGE_LAYOUT_TYPE = "Escalado" Then
            VisorListasPublico.BACKGROUNDIMAGE_STYLE = "SCALE"
        End If

        VisorListasPublico.Refresh()
    End Function
    ''' <summary>
    ''' Returns a copy scaled so that its longer side equals SIZE_MAXIMO_ESPERADO, keeping the
    ''' aspect ratio. Square images become SIZE by SIZE.
    ''' </summary>
    Function LogoResize_FIXED_PARA_TILE(Imagen_Original As Image, SIZE_MAXIMO_ESPERADO As Integer) As Image

        Dim sourcewidth As Integer = Imagen_Original.Width
        Dim sourceheight As Integer = Imagen_Original.Height

        Dim Ancho_Final As Integer = SIZE_MAXIMO_ESPERADO
        Dim Alto_Final As Integer = SIZE_MAXIMO_ESPERADO
        'Validaciones para conseguir el tamaño final del thumb.
        If Imagen_Original.Height > Imagen_Original.Width Then
            'La imagen es vertical:
            Ancho_Final = (Ancho_Final / Imagen_Original.Height) * Imagen_Original.Width
        End If
        ' For a 200x100 image and size 64, the height is 64/200*100 = 32, giving 64x32.
        If Imagen_Original.Height < Imagen_Original.Width Then
            'La imagen es horizontal:
            Alto_Final = (Alto_Final / Imagen_Original.Width) * Imagen_Original.Height
        End If

        Dim newbitmap As New Bitmap(Ancho_Final, Alto_Final)
        Dim g As Graphics = Graphics.FromImage(newbitmap)

        g.InterpolationMode = InterpolationMode.Low
        g.CompositingQuality = CompositingQuality.HighSpeed
        g.SmoothingMode = SmoothingMode.HighSpeed
        g.PixelOffsetMode = PixelOffsetMode.HighSpeed

        'Fix para el error donde las figuras por tile se veian unidas.
        Dim wrapMode As New ImageAttributes()
        ' TileFlipXY makes the edge pixels sample mirrored content instead of the transparent
        ' border DrawImage otherwise blends in. That border is what drew seams between tiles.
        wrapMode.SetWrapMode(System.Drawing.Drawing2D.WrapMode.TileFlipXY)

        Dim destination As New Rectangle(0, 0, Ancho_Final, Alto_Final)

        ' The whole source rectangle is drawn into the full destination, at low quality for speed.
        g.DrawImage(Imagen_Original, destination, 0, 0, sourcewidth, sourceheight, GraphicsUnit.Pixel, wrapMode)

        g.Dispose()
        Return newbitmap
    End Function
#End Region

#End Region

#Region "Funciones para Livestreamer."
    ''' <summary>
    ''' This has the same logic as the Streamlink poller but a different label. YouTube-DL is
    ''' watched through the same Livestreamer process variable.
    ''' </summary>
    Private Sub Requisador_Descarga_YouTube_Tick(sender As Object, e As EventArgs) Handles Requisador_Descarga_YouTube.Tick
        On Error Resume Next
        If Livestreamer.HasExited Then
            toolstrip3.Visible = False

            Requisador_Descarga_YouTube.Stop()
            MsgBox_Custom.AbrirMsgBox("Error", "Error de descarga." & vbNewLine & "Es posible que el enlace tenga un problema.", Me)
            reproductor_esta_cargando = False
        Else
            If Not File.Exists(ruta_guardado_actual) Then
                toolstrip3.Visible = True
                toolstriplabel5.Text = "Cargando YouTube-DL"

                reproductor_esta_cargando = True
            End If
        End If
    End Sub
#End Region

#Region "Funciones para la ejecucion de reproductores."

    ''' <summary>
    ''' Runs a program with no window and returns an untyped value. That value is its standard
    ''' output, plus standard error when OBTENER_SOLO_EXIT_CODE is False, or the exit code when it
    ''' is True.
    ''' </summary>
    Function ObtenerOutputProceso_INSTANT(Archivo As String, Argumentos As String, OBTENER_SOLO_EXIT_CODE As Boolean)
        Dim Process_Del_Output As New Process
        Dim Output As String

        With Process_Del_Output
            .StartInfo.CreateNoWindow = True

            .EnableRaisingEvents = True
            .StartInfo.UseShellExecute = False
            .StartInfo.RedirectStandardOutput = True
            .StartInfo.FileName = Archivo
            .StartInfo.Arguments = Argumentos
            Try
                .Start()
                ' The output is read before waiting, so a child that fills the pipe cannot block.
                Output = .StandardOutput.ReadToEnd
                .WaitForExit()
                ' When the flag is set, the exit code replaces the collected output and is
                ' converted to a String on assignment.
                If OBTENER_SOLO_EXIT_CODE = True Then
                    Output = .ExitCode
                Else
                    Output &= .StandardError.ReadToEnd
                End If
            Catch
                Try
                    .Kill()
                Catch

                End Try
            End Try
        End With
        Process_Del_Output.Dispose()
        Return Output
    End Function
    ''' <summary>
    ''' Replaces only the first occurrence. "abcabc" with "b" replaced by "X" gives "aXcabc", and
    ''' text without the search string comes back unchanged.
    ''' </summary>
    Private Function ReplaceFirst(text As String, search As String, replace As String) As String
        Dim pos As Integer = text.IndexOf(search)
        If pos < 0 Then
            Return text
        End If
        Return text.Substring(0, pos) & replace & text.Substring(pos + search.Length)
    End Function
    Function ObtenerURLSinArgumentos(URL As String) As String
        If Not File.Exists(URL) Then
            If URL.Contains("[") Then URL = URL.Remove(URL.IndexOf("["))
        End If
        Return URL
    End Function
    ''' <summary>
    ''' Starts the configured player for URL and returns its process Id. With MPV, "|NAME=value"
    ''' suffixes become HTTP headers, bracket options become player arguments and the last clicked
    ''' item's command parameters are appended.
    ''' </summary>
    Public Function LanzarReproductor(Titulo As String, URL As String, Mantener_Titulos_Originales_OSD As Boolean, UsarComillas As Boolean, Cacheable_Full As Boolean, Optional IGNORAR_PARAMETROS_ULTIMOITEMCLICKEADO As Boolean = False, Optional ForzarReconexion As Boolean = False)
        On Error Resume Next
        ' With single-instance enabled, the current player is stopped before a new one is created.
        Dim Instancia_Unica As String = Leer_Settings("Archivos/Opciones.PELLAREL", "PELLAREL_INSTANCIA_UNICA_REPRODUCTOR")
        If Instancia_Unica = "Habilitado" Then
            Finalizar_Reproductor_Acual()
        End If

        'Destruir y crear instancia del reproductor.
        MPV_Player.Dispose()
        MPV_Player = New Process
        MPV_Player.StartInfo.UseShellExecute = True

        URL = URL.Replace("hls://", "")
        URL = URL.Replace("hlsvariant://", "")
        If Leer_Settings("Archivos/Opciones.PELLAREL", "CHANGE_PLAYER") = "MPV" Then
            Dim Argumentos_Dinamicos_HTTP_Headers_Del_Archivo_De_Entrada_Cadena As String = ""
            Dim URL_HTTPHEADERS As String = URL
            Dim COMA_DETECTADA As Boolean = False
            If URL_HTTPHEADERS.Contains("|") Then
                URL_HTTPHEADERS = URL_HTTPHEADERS.Remove(0, URL_HTTPHEADERS.IndexOf("|"))

                Dim Lista_Referencias() As String = URL_HTTPHEADERS.Split(New String() {"|"}, StringSplitOptions.None)
                For Each sLine As String In Lista_Referencias
                    If Not String.IsNullOrEmpty(sLine) Then
                        URL = URL.Replace("|" & sLine, "")

                        ' Only the first "=" becomes ": ", so header values may contain "=".
                        sLine = Replace(sLine, "=", ": ", 1, 1)
                        'No se admiten comas en los headers extras introducidos.
                        If sLine.Contains(",") = True Then
                            COMA_DETECTADA = True
                            sLine = sLine.Replace(",", "")
                        End If
                        Argumentos_Dinamicos_HTTP_Headers_Del_Archivo_De_Entrada_Cadena &= "'" & sLine & "',"
                    End If
                Next
                ' The last comma is dropped so the joined list ends on a quoted header.
                If Argumentos_Dinamicos_HTTP_Headers_Del_Archivo_De_Entrada_Cadena.EndsWith(",") Then Argumentos_Dinamicos_HTTP_Headers_Del_Archivo_De_Entrada_Cadena = Argumentos_Dinamicos_HTTP_Headers_Del_Archivo_De_Entrada_Cadena.Remove(Argumentos_Dinamicos_HTTP_Headers_Del_Archivo_De_Entrada_Cadena.Length - 1)

                ' A fixed Sender header is always listed first. Regex.Unescape also turns
                ' backslash escapes in the supplied headers into their characters.
                MPV_Player.StartInfo.Arguments &= Regex.Unescape(" --http-header-fields='Sender: BriteNor'," & Argumentos_Dinamicos_HTTP_Headers_Del_Archivo_De_Entrada_Cadena)

                If COMA_DETECTADA = True Then
                    MsgBox("Un header solicitado contenia una coma, la cual es considerada un caracter invalido por MPV, sus apariciones fueron eliminadas.", MsgBoxStyle.Information, "Aviso")
                End If
            End If
        End If
        URL = Limpiar_Manejo_Interno_De_String(URL, True)

        If Leer_Settings("Archivos/Opciones.PELLAREL", "CHANGE_PLAYER") = "MPV" Then
            MPV_Player.StartInfo.FileName = "Archivos/MPV/mpv.exe"

            ' The header arguments built above are passed into ConfigurarArgumentosMPV, and its
            ' result replaces the argument string. The headers survive only if that function keeps
            ' its input.
            MPV_Player.StartInfo.Arguments = ConfigurarArgumentosMPV(MPV_Player.StartInfo.Arguments, Titulo, Mantener_Titulos_Originales_OSD, UsarComillas, Cacheable_Full, ForzarReconexion)

            ' Streams ending in .mjpg get no cache and endless looping. All others get the
            ' threaded demuxer.
            If URL.EndsWith(".mjpg") Then
                MPV_Player.StartInfo.Arguments &= " --cache=no --loop=inf"
            Else
                MPV_Player.StartInfo.Arguments &= " --demuxer-thread=yes" ' THREADDED DEMUXER FIX (Razonamiento: Permite obligar a la cache de MPV a usar un thread especifico para la carga de datos, mucho mas rapido.)
            End If

            ' This tests the URL stored on the last clicked list item, not the URL parameter, even
            ' when IGNORAR_PARAMETROS_ULTIMOITEMCLICKEADO is set.
            If Leer_TAG_Item(ultimo_item_lista_clickeado.tag, "URL").ToLower.Contains("vaughnlive.tv") = True Then
                'VaughnLive tiende a tener problemas de sincronizacion de audio unos segundos al iniciar, esto tendria que hacer que sea mas sencillo de arreglar al no ser un parche permanente en el stream.
                ' = False --> Habilita Async Audio Resample, Desactiva video frame dropping desactivando el sync de audio.
                MPV_Player.StartInfo.Arguments &= " --no-initial-audio-sync --video-sync=display-adrop" 'En - Oct 23 2015, Arregla los problemas de audio-sync en VaughnLive 
            End If

            If URL.StartsWith("ftp://") Then
                ' Arregla el inicio de reproduccion para archivos en FTP con nombres inusuales. (MPV)
                URL = System.Net.WebUtility.UrlDecode(URL)
            End If

            ' Double quotes in the URL are replaced by %22 so they cannot end the quoted argument
            ' early.
            MPV_Player.StartInfo.Arguments &= " """ & ObtenerURLSinArgumentos(URL).Replace("""", "%22") & """"

        Else
            ' Any other CHANGE_PLAYER value is used directly as the executable path and receives
            ' only the quoted URL.
            MPV_Player.StartInfo.FileName = Leer_Settings("Archivos/Opciones.PELLAREL", "CHANGE_PLAYER")
            MPV_Player.StartInfo.Arguments = """" & ObtenerURLSinArgumentos(URL).Replace("""", "%22") & """"
        End If

        'SUBTITULOS! MPV
        Dim SubFileDynamic As String = ""
        If URL.Contains("[SUBTITULO=") Then
            If Leer_Settings("Archivos/Opciones.PELLAREL", "CHANGE_PLAYER") = "MPV" Then
                ' Takes the text between "[SUBTITULO=" and the last "]". For example,
                ' "…[SUBTITULO=C:\s.srt]" yields "C:\s.srt". Values of two characters or fewer are
                ' ignored.
                SubFileDynamic = URL.Remove(0, URL.IndexOf("[SUBTITULO=") + "[SUBTITULO=".Length)
                SubFileDynamic = SubFileDynamic.Remove(SubFileDynamic.LastIndexOf("]"))
                If SubFileDynamic.Length > 2 Then
                    MPV_Player.StartInfo.Arguments &= " --sub-file=""" & SubFileDynamic.Replace("""", "%22") & """"
                End If
            End If
        End If

        'Reproducir
        If IGNORAR_PARAMETROS_ULTIMOITEMCLICKEADO = False Then
            Dim ITEM_CLICK = ultimo_item_lista_clickeado.tag
            MPV_Player.StartInfo.Arguments &= " " & Leer_TAG_Item(ITEM_CLICK, "PARAMETROS_CMD")
        End If
        ' The window style is Hidden, which the player may ignore for its video window.
        MPV_Player.StartInfo.WindowStyle = ProcessWindowStyle.Hidden 'Ocultar la ventana, los canales se reproducen en modo ventana.

        ' The relative executable path is checked against the current directory before starting.
        ' On success, Requisador_Reproductor is enabled through Invoke so it runs on the interface
        ' thread.
        If File.Exists(MPV_Player.StartInfo.FileName) Then
            Calidad_Actual_YouTubeDL = "NOT_SELECTED"
            MPV_Player.Start()
            Invoke(New dlgTimerEnable(AddressOf TimerEnable), Requisador_Reproductor, True)
        Else
            MsgBox_Custom.AbrirMsgBox("Error", "Reproductor no encontrado.", Me)
            MPV_Player.Dispose()
        End If
        Return MPV_Player.Id
    End Function
    ''' <summary>
    ''' Requests url with the given referer and user agent through the shared Container cookie jar,
    ''' and returns the raw Set-Cookie header. That header is Nothing when the response sets none.
    ''' </summary>
    Function ObtenerCookies(url As String, referer As String, userag As String) As String
        Dim HTTPRequest As HttpWebRequest = WebRequest.Create(url)
        Dim Cookies As String = ""
        HTTPRequest.Referer = referer
        HTTPRequest.UserAgent = userag
        HTTPRequest.Accept = "text/html, application/xhtml+xml, */*"
        HTTPRequest.CookieContainer = Container
        Dim TaskRespuesta As Task(Of WebResponse) = HTTPRequest.GetResponseAsync
        ' Pumps window messages while the request runs, so the interface keeps responding during
        ' this synchronous wait.
        Do Until TaskRespuesta.IsCompleted
            Application.DoEvents()
        Loop
        ' If the request failed, Result throws rather than returning a response.
        Cookies = TaskRespuesta.Result.Headers.Get("Set-Cookie")
        TaskRespuesta.Result.Close()
        Return Cookies
    End Function

    ''' <summary>
    ''' Extracts every entry under Carpeta_Salida, creating folders as needed and overwriting
    ''' existing files.
    ''' </summary>
    Function DescomprimirArchivoZIP(Ruta_ZIP As String, Carpeta_Salida As String)
        ' The trailing separator stops "C:\out" from matching as a prefix of "C:\outside\…" in the
        ' check below.
        Dim Carpeta_Completa As String = Path.GetFullPath(Carpeta_Salida).TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
        Using archive As ZipArchive = ZipFile.OpenRead(Ruta_ZIP)
            For Each entry As ZipArchiveEntry In archive.Entries
                Dim destinationPath As String = Path.GetFullPath(Path.Combine(Carpeta_Salida, entry.FullName))
                ' An entry whose name leads outside Carpeta_Salida is skipped.
                If Not destinationPath.StartsWith(Carpeta_Completa) Then Continue For

                Dim Carpeta_Destino As String = Path.GetDirectoryName(destinationPath)
                If Not Directory.Exists(Carpeta_Destino) Then
                    Directory.CreateDirectory(Carpeta_Destino)
                End If


                ' Folder entries, whose names end in "/", have no file name. They only cause their
                ' directory to be created.
                If Not String.IsNullOrEmpty(Path.GetFileName(destinationPath)) Then
                    ZipFileExtensions.ExtractToFile(entry, destinationPath, True)

                End If
            Next
        End Using
    End Function
    ''' <summary>
    ''' Runs the Peerflix script under the bundled node.exe into a folder the user picks.
    ''' DOWNLOAD_ONLY decides which poller watches it and which label IniciarProcesoOutput receives.
    ''' </summary>
    Sub LanzarPeerflix(Titulo As String, URL As String, DOWNLOAD_ONLY As Boolean)
        On Error Resume Next
        'Destruir y crear instancia del reproductor.
        Livestreamer = New Process
        Livestreamer.StartInfo.UseShellExecute = True

        Livestreamer.StartInfo.FileName = "Archivos/NodeJS/node.exe"
        Dim Peerflix_Path As String = url_trabajo_app & "/Archivos/Peerflix/app.js"
        Livestreamer.StartInfo.Arguments &= """" & Peerflix_Path & """"

        Livestreamer.StartInfo.Arguments &= " """ & URL.Replace("""", "%22") & """"
        Dim Preguntar_Guardado As Boolean = False
        Using Dialogo_Carpeta As New FolderSelectDialog
            With Dialogo_Carpeta
                .Title = "¿Donde lo guardamos?"
            End With
            Dim Estado_Folder_Selection = Dialogo_Carpeta.ShowDialog(Me)
            If Estado_Folder_Selection = Windows.Forms.DialogResult.OK And Not String.IsNullOrEmpty(Dialogo_Carpeta.FolderName) Then
                ' The pollers test File.Exists on ruta_guardado_actual. While no file by this name
                ' exists, they keep the loading bar visible until the process exits.
                ruta_guardado_actual = "CALDIFEROS_UMAKATRON_PORTATIL"
                Livestreamer.StartInfo.Arguments &= " -f """ & Dialogo_Carpeta.FolderName & """"
            Else
                Preguntar_Guardado = True
                ' Cancelling, or picking no folder, leaves before anything starts. The Using block
                ' still disposes the dialog.
                Exit Sub
            End If
        End Using
        If Preguntar_Guardado = True Then

        Else
            Livestreamer.StartInfo.WindowStyle = ProcessWindowStyle.Hidden 'Ocultar la ventana, los canales se reproducen en modo ventana.

            If File.Exists(Livestreamer.StartInfo.FileName) Then
                ' A download is watched by Requisador_Descarga_LiveStreamer, and playback by
                ' Requisador_Livestreamer. Both timers are enabled through Invoke on the interface
                ' thread.
                If DOWNLOAD_ONLY Then
                    IniciarProcesoOutput(Livestreamer, "descarga")
                    Invoke(New dlgTimerEnable(AddressOf TimerEnable), Requisador_Descarga_LiveStreamer, True)
                Else
                    IniciarProcesoOutput(Livestreamer, "reproduccion")
                    Invoke(New dlgTimerEnable(AddressOf TimerEnable), Requisador_Livestreamer, True)
                End If
            Else
                MsgBox_Custom.AbrirMsgBox("Error", "NodeJS no encontrado.", Me)
            End If
        End If


    End Sub
#End Region

End Class
