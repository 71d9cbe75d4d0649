' Builds the mpv command line for playback and holds small form helpers: a black-or-white text
' colour for a background, UI updates marshalled to the form's thread, Windows-startup
' registration, and the temporary playlist path. ConfigurarArgumentosMPV reads each option from
' the settings file Archivos/Opciones.PELLAREL through Leer_Settings and appends one
' space-separated flag per option to the string it was given. The registry helpers act on the
' current user's Run key, and ManejarInicioWindowsBriteNor picks which one runs from the
' EJECUTAR_AL_INICIO setting.
Imports System.Web
Imports System.Threading
Imports System.IO.Compression
Imports Microsoft.Win32
Imports System.IO
Partial Public Class Inicio
    Inherits Form

    Function ConfigurarArgumentosMPV(Argumentos As String, Titulo As String, Mantener_Titulos_Originales_OSD As Boolean, UsarComillas As Boolean, Cacheable_Full As Boolean, ForzarReconexion As Boolean)
        ' Any failing statement is skipped and the next one runs, so a failed read or conversion
        ' leaves that option out or at its earlier value instead of stopping the build.
        On Error Resume Next
        ' Quote characters are stripped from the title because it is later wrapped in single
        ' quotes (double quotes when UsarComillas is set), and a quote left inside would end the
        ' --title value early.
        Titulo = Titulo.Replace("'", "")
        Titulo = Titulo.Replace(Chr(34), "")
        Titulo = Titulo.Replace(Chr(145), "")
        Titulo = Titulo.Replace(Chr(146), "")
        Titulo = Titulo.Replace(Chr(147), "")
        Titulo = Titulo.Replace(Chr(148), "")
        Dim MPV_CACHE_HANDLE As String
        MPV_CACHE_HANDLE = Leer_Settings("Archivos/Opciones.PELLAREL", "MPV_CACHE_HANDLE")
        ' Cacheable_Full picks a fixed or RAM-based cache size; otherwise mpv chooses with
        ' --cache=auto.
        If Cacheable_Full Then
            If MPV_CACHE_HANDLE = "Original" Then
                'MPV CACHE HANDLE ORIGINAL
                Argumentos = Argumentos & " " & "--cache-secs=300"
                Argumentos = Argumentos & " " & "--cache=102400"
            Else
                'MPV CUSTOMIZADO
                Dim Ram_Seleccionada_Usuario As String
                Ram_Seleccionada_Usuario = Leer_Settings("Archivos/Opciones.PELLAREL", "LIVESTREAMER_RAM_LIMIT")
                ' A value such as "1/4" means a fraction of physical memory, for example 16384 MB
                ' total gives Math.Round(16384 / 4) = 4096; anything not numeric falls back to
                ' 100.
                If Ram_Seleccionada_Usuario.StartsWith("1/") Then
                    Dim RAMusarDividir = Ram_Seleccionada_Usuario.Remove(0, 2)
                    Dim RAMActual As String = My.Computer.Info.TotalPhysicalMemory / 1024 / 1024
                    Ram_Seleccionada_Usuario = Math.Round(RAMActual / RAMusarDividir)
                Else
                    Dim esNumerico As Boolean = IsNumeric(Ram_Seleccionada_Usuario)
                    If esNumerico = False Then
                        Ram_Seleccionada_Usuario = "100"
                    End If
                End If
                ' The MB figure is multiplied by 1024 before rounding, so the fallback 100 becomes
                ' 102400, the same size the Original branch passes.
                Ram_Seleccionada_Usuario = Int(Ram_Seleccionada_Usuario) * 1024
                Ram_Seleccionada_Usuario = RedondearNumero(Ram_Seleccionada_Usuario)
                Argumentos = Argumentos & " " & "--cache-secs=" & "0"
                Argumentos = Argumentos & " " & "--cache=" & Ram_Seleccionada_Usuario
            End If
        Else
            Argumentos = Argumentos & " " & "--cache=" & "auto"
        End If
        Dim MPV_FORCE_RECON As String
        MPV_FORCE_RECON = Leer_Settings("Archivos/Opciones.PELLAREL", "MPV_FORCE_RECON")
        ' The setting can only switch forced reconnection on; it never turns off a True passed by
        ' the caller.
        If MPV_FORCE_RECON = "Habilitado" Then
            ForzarReconexion = True
        End If
        If ForzarReconexion Then
            If Leer_TAG_Item(ultimo_item_lista_clickeado.tag, "URL").ToLower.StartsWith("rtsp://") Then
            Else
                Argumentos = Argumentos & " " & "--network-timeout=" & "600"
                Argumentos = Argumentos & " " & "--loop=force"
            End If
        End If
        Dim pantallas As Screen() = Screen.AllScreens
        Dim pantalla_actual As Screen = Screen.FromControl(Me)
        ' The index of the form's current monitor within Screen.AllScreens is passed as --screen.
        Dim indice_pantalla = Array.IndexOf(pantallas, pantalla_actual)
        Argumentos = Argumentos & " " & "--screen=" & indice_pantalla
        Argumentos = Argumentos & " " & "--ytdl-format=" & Calidad_Actual_YouTubeDL
        ' Setting no-cache-dir with an empty value passes that youtube-dl option as a bare flag.
        Argumentos = Argumentos & " " & "--ytdl-raw-options=no-cache-dir="
        Argumentos = Argumentos & " " & "--keep-open=yes"
        Dim Ruta_Archivo_Config As String = "Archivos/Opciones.PELLAREL"
        If Leer_Settings(Ruta_Archivo_Config, "MPV_SAFE_MODE") = "Habilitado" Then
            Argumentos = Argumentos & " " & "--no-input-cursor"
        End If
        If Leer_Settings(Ruta_Archivo_Config, "MPV_ESTADO_INICIAL") = "Pantalla completa" Then
            Argumentos = Argumentos & " " & "--fs"
        End If
        If Leer_Settings(Ruta_Archivo_Config, "MPV_ALWAYSONTOP") = "Habilitado" Then
            Argumentos = Argumentos & " " & "--ontop"
        End If
        If Leer_Settings(Ruta_Archivo_Config, "MPV_TASKBARPROGRESS") = "Deshabilitado" Then
            Argumentos = Argumentos & " " & "--no-taskbar-progress"
        End If
        If Leer_Settings(Ruta_Archivo_Config, "MPV_TITLEBAR") = "Oculta" Then
            Argumentos = Argumentos & " " & "--no-border"
        End If
        ' The two aspect checks are exclusive values of one setting, so at most one --video-aspect
        ' is added.
        If Leer_Settings(Ruta_Archivo_Config, "MPV_ASPECT_RATIO") = "16:9" Then
            Argumentos = Argumentos & " " & "--video-aspect=16:9"
        End If
        If Leer_Settings(Ruta_Archivo_Config, "MPV_ASPECT_RATIO") = "4:3" Then
            Argumentos = Argumentos & " " & "--video-aspect=4:3"
        End If
        If Leer_Settings(Ruta_Archivo_Config, "MPV_METODO_RECORTE") = "Pan and scan" Then
            Argumentos = Argumentos & " " & "--panscan=1.0"
        End If
        Dim Asi_se_requiere_vo_opengl As Boolean
        Asi_se_requiere_vo_opengl = False
        Dim DECODIFICACION_POR_HARDWARE = Leer_Settings(Ruta_Archivo_Config, "MPV_VIDEO_HWDEC")
        ' A value that matches no case adds no --hwdec flag at all.
        Select Case DECODIFICACION_POR_HARDWARE
            Case "DXVA2" '-OK
                'DXVA2
                Asi_se_requiere_vo_opengl = True
                Argumentos = Argumentos & " " & "--vo=opengl"
                Argumentos = Argumentos & " " & "--hwdec=dxva2"
            Case "DXVA2 (COPY)" '-OK
                'DXVA2 COPY
                Argumentos = Argumentos & " " & "--hwdec=dxva2-copy"
            Case "D3D11VA" '-OK
                'D3D11VA
                Asi_se_requiere_vo_opengl = True
                Argumentos = Argumentos & " " & "--vo=opengl"
                Argumentos = Argumentos & " " & "--hwdec=d3d11va"
                Argumentos = Argumentos & " " & "--vf=d3d11vpp"
            Case "D3D11VA (COPY)" '-OK
                'D3D11VA COPY
                Argumentos = Argumentos & " " & "--hwdec=d3d11va-copy"
            Case "Automatico" '-OK
                'AUTOMATICO
                Argumentos = Argumentos & " " & "--hwdec=auto"
            Case "Automatico (COPY)" '-OK
                'AUTOMATICO COPY
                Argumentos = Argumentos & " " & "--hwdec=auto-copy"
            Case "Deshabilitado" '-OK
                'DESHABILITADO
                Argumentos = Argumentos & " " & "--hwdec=no"
        End Select
        If Asi_se_requiere_vo_opengl = False Then
            Dim VO_DRIVER = Leer_Settings(Ruta_Archivo_Config, "MPV_VIDEO_DRIVER")
            If VO_DRIVER = "Direct3D" Then
                Argumentos = Argumentos & " " & "--vo=direct3d" '-OK
            End If
            If VO_DRIVER = "OpenGL" Then
                Argumentos = Argumentos & " " & "--vo=opengl" '-OK
            End If
        End If
        ' Defaults apply when a setting is missing or holds another value: auto visibility, box
        ' layout, 1.5 scale and box alpha 127; "Opaco" maps to 0 and "Transparente" to 255.
        Dim OSD_VISIBILITY As String = "auto"
        Dim OSD_VISUAL_STYLE As String = "box"
        Dim OSD_SCALE_SIZE As String = "1.5"
        Dim OSD_TRANSPARENCY As String = "127"
        If Leer_Settings(Ruta_Archivo_Config, "OSD_VISIBILITY") = "Siempre oculto" Then OSD_VISIBILITY = "never"
        If Leer_Settings(Ruta_Archivo_Config, "OSD_VISIBILITY") = "Siempre visible" Then OSD_VISIBILITY = "always"
        If Leer_Settings(Ruta_Archivo_Config, "OSD_SCALE_SIZE") = "50%" Then OSD_SCALE_SIZE = "0.5"
        If Leer_Settings(Ruta_Archivo_Config, "OSD_SCALE_SIZE") = "100%" Then OSD_SCALE_SIZE = "1.0"
        If Leer_Settings(Ruta_Archivo_Config, "OSD_TRANSPARENCY") = "Opaco" Then OSD_TRANSPARENCY = "0"
        If Leer_Settings(Ruta_Archivo_Config, "OSD_TRANSPARENCY") = "Transparente" Then OSD_TRANSPARENCY = "255"
        If Leer_Settings(Ruta_Archivo_Config, "OSD_VISUAL_STYLE") = "SlimBox" Then OSD_VISUAL_STYLE = "slimbox"
        If Leer_Settings(Ruta_Archivo_Config, "OSD_VISUAL_STYLE") = "BottomBar" Then OSD_VISUAL_STYLE = "bottombar"
        If Leer_Settings(Ruta_Archivo_Config, "OSD_VISUAL_STYLE") = "TopBar" Then OSD_VISUAL_STYLE = "topbar"
        ' One scale value is used for windowed, fullscreen and forced-window modes.
        Argumentos = Argumentos & " " & "--script-opts=osc-seekbarstyle=slider,osc-scalewindowed=" & OSD_SCALE_SIZE & ",osc-scalefullscreen=" & OSD_SCALE_SIZE & ",osc-scaleforcedwindow=" & OSD_SCALE_SIZE & ",osc-vidscale=no,osc-layout=" & OSD_VISUAL_STYLE & ",osc-visibility=" & OSD_VISIBILITY & ",osc-boxalpha=" & OSD_TRANSPARENCY
        ' Begins with a comma and no space because it continues the --script-opts list of the
        ' previous line.
        Argumentos = Argumentos & ",osc-deadzonesize=0,osc-hidetimeout=2000,osc-minmousemove=0"
        ' The title is single-quoted here; the UsarComillas step below can turn these into double
        ' quotes.
        Argumentos = Argumentos & " " & "--title='MPV - " & Titulo & "'"
        Argumentos = Argumentos & " " & "--geometry=50%x50%+50%+50%"
        Argumentos = Argumentos & " " & "--force-window=yes"
        Argumentos = Argumentos & " " & "--alang=es,esLA,esES,spa,en,eng"
        Argumentos = Argumentos & " " & "--slang=es,esLA,esES,spa,en,eng"
        ' The replace covers the whole string, including any single quotes already in the
        ' Argumentos passed in.
        If UsarComillas Then
            Argumentos = Argumentos.Replace("'", Chr(34))
        End If
        Return Argumentos
    End Function

    Function ObtenerColorOpuesto(ByVal Color_Fondo As Color) As Color
        Dim d As Double
        Dim valorExtra As Integer = 0
        ' Uses YIQ luma weights: white (255,255,255) gives d = 0, so black text, while navy
        ' (0,0,128) gives about 0.94, so white text.
        d = 1 - (0.299 * Color_Fondo.R + 0.587 * Color_Fondo.G + 0.114 * Color_Fondo.B) / 255
        If d < 0.5 Then
            ' Elija colores YIQ para determinar qué color de texto se usará sobre el fondo sólido
            valorExtra = 0 ' El texto será negro
        Else
            valorExtra = 255  ' El texto será Blanco
        End If
        Return Color.FromArgb(valorExtra, valorExtra, valorExtra)
    End Function

    Public Sub LimpiarVisordeListasTHREADSAFE()
        ' Invoke blocks the calling worker until the UI thread has cleared the viewer's controls.
        Me.Invoke(New MethodInvoker(Sub()
                                        VisorListasPublico.Controls.Clear()
                                    End Sub))
    End Sub

    Function ManejarInicioWindowsBriteNor()
        Dim EJECUTAR_AL_INICIO As String = Leer_Settings("Archivos/Opciones.PELLAREL", "EJECUTAR_AL_INICIO")
        If EJECUTAR_AL_INICIO = "Habilitado" Then
            ' The registered path is built from the process's current directory, not the folder
            ' the executable was loaded from.
            AgregarAppInicioWindows("BriteNor", Directory.GetCurrentDirectory & "/BriteNor.exe")
        Else
            QuitarAppInicioWindows("BriteNor")
        End If
    End Function

    Function AgregarAppInicioWindows(Nombre As String, Ruta As String)
        Dim key As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True)
        ' The path is stored in double quotes so Windows reads a path with spaces as one command.
        key.SetValue(Nombre, Chr(34) & Ruta & Chr(34))
        key.Close()
    End Function

    Function QuitarAppInicioWindows(Nombre As String)
        Dim key As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True)
        ' Passing False makes DeleteValue return quietly when no value with this name exists.
        key.DeleteValue(Nombre, False)
        key.Close()
    End Function

    Sub CambiarVisibilidadObjeto_THREADSAFE(OBJETO As Object, Visibilidad As Boolean)
        Me.Invoke(New MethodInvoker(Sub()
                                        ' Visible is resolved late-bound at run time, so OBJETO
                                        ' can be any object that has such a property.
                                        OBJETO.Visible = Visibilidad
                                    End Sub))
    End Sub

    ''' <summary>
    ''' Shows the status bar with the given text. Workers call this instead of setting the controls.
    ''' </summary>
    Sub MostrarEstado_THREADSAFE(Texto As String)
        Me.Invoke(New MethodInvoker(Sub()
                                        toolstrip3.Visible = True
                                        toolstriplabel5.Text = Texto
                                    End Sub))
    End Sub

    Function Obtener_PELLAREL_TMP_LIST_ACTUAL() As String
        ' CreateDirectory does nothing when the folder already exists, so this is safe to call
        ' before every use.
        Directory.CreateDirectory("Listas/PELLAREL_TEMP_LIST")
        ' Each viewer gets its own temporary .m3u file named after VisorListasPublico.Name.
        Dim RUTA_LIST As String = "Listas/PELLAREL_TEMP_LIST/" & VisorListasPublico.Name & ".m3u"
        Return RUTA_LIST
    End Function
End Class
