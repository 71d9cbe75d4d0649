' Holds the state of the main form: designer controls, timers, background workers, web clients,
' helper processes, lists and flags, most of them given an initial value where they are declared.
' Fields marked WithEvents let Handles clauses in other parts of this partial class attach to
' their events. The constructor builds the designer controls and then turns on double-buffered
' painting for the whole form.
Partial Public Class Inicio

    Inherits Form

    #Region "DESARROLLO"

    Friend WithEvents Requisador_MejoradorAparienciaPestañas As Timer

    '--------------------- SCRIPT GRAFICO DE PESTAÑAS ------------------------------

    ' [DISEÑADOR]
    Friend WithEvents Panel8 As Panel
    ''' <summary>
    ''' WithEvents lets handlers elsewhere in the class attach to these controls' events with
    ''' Handles clauses, without wiring them up by hand.
    ''' </summary>
    Friend WithEvents halloween_anim1 As PictureBox
    Friend WithEvents Panel11 As Panel
    Friend WithEvents halloween_anim3 As PictureBox
    Friend WithEvents halloween_anim2 As PictureBox
    Friend WithEvents Panel9 As Panel
    Friend WithEvents Panel12 As Panel
    Friend WithEvents PictureBox22 As PictureBox
    Friend WithEvents TAB_HISTORY_BUTTON As PictureBox
    Friend WithEvents BURGERMENU_BUTTON_2 As PictureBox
    Friend WithEvents LIST_ACTION_BUTTON As PictureBox
    Friend WithEvents DOWNLOADS_BUTTON As PictureBox
    Friend WithEvents BURGERMENU_BUTTON_1 As PictureBox
    Friend WithEvents WAITER_NUEVA_TAREA As Timer
    Friend WithEvents Panel10 As Panel
    Friend WithEvents jake_anim1 As PictureBox
    Friend WithEvents jake_anim2 As PictureBox
    Friend WithEvents Panel13 As Panel
    Friend WithEvents xmas_anim3 As PictureBox
    Friend WithEvents xmas_anim2 As PictureBox
    Friend WithEvents xmas_anim1 As PictureBox

    ''' <summary>
    ''' Created by its field initializer, which runs before the constructor body, so the timer
    ''' already exists when InitializeComponent runs.
    ''' </summary>
    Public WithEvents VISORLISTASPUBLICO_BACKGROUNDPAINTER_TIMER As New Timer

    '---------------------BUSCADOR POR COMODIN--------------------------
    Dim CTRL_ESTA_PRESIONADO As Boolean = False

    '--------------------SINGLE INSTANCE ENGINE-------------------------
    Friend NEW_INSTANCE_RESTORE_SENDED As Boolean = False

    '--------------------MAXIMIZAR AYUDAS-------------------------
    Dim LAST_MAXIMIZE_ORDER_REQUIRED As Boolean = False

    '-----------COMPONENTES ADICIONALES MULTIPLATAFORMA-----------
    Dim EVITAR_DIALOGO_CONFIRMACION_DESCARGA_COMPONENTES_EXTERNOS As Boolean = False
    Dim HABILITAR_ULTIMA_PESTAÑA_CLICKEADA_TextChanged As Boolean = False
    '----------------- Comprobador de Actualizaciones---------------
    Dim INITIAL_UPDATES_CHECK_LAUNCHED As Boolean = False

#End Region

    ''' <summary>
    ''' The process plus a ready flag, a reply string and a status string; they start as false and
    ''' empty until values are stored in them.
    ''' </summary>
    Dim PLUGINS_PARSER_PROCESS As New Process()
    Dim DEVOLUCION_PLUGINS_PARSER_READY As Boolean = False
    Dim DEVOLUCION_PLUGINS_PARSER_STRING As String = ""
    Dim DEVOLUCION_PLUGINS_PARSER_STATUS As String = ""

    ''' <summary>
    ''' One packed 32-bit ARGB integer, passed to the single-argument overload of FromArgb.
    ''' </summary>
    Dim COLOR_ICONOS_GENERICOS As Color = Color.FromArgb(-786310)

    Dim ULTIMA_PESTAÑA_MEJORADOR_APARIENCIA As Button = Nothing
    Dim TEXTO_YA_ESTABLECIDO As Boolean = False
    ''' <summary>
    ''' Typed as Object, so it can hold whichever control was last clicked, whatever its type.
    ''' </summary>
    Public WithEvents ULTIMA_PESTAÑA_CLICKEADA As New Object
    Dim NUMERO_INALTERABLE_PESTAÑAS_CREADAS As Integer = 0
    ''' <summary>
    ''' Created at construction, like the other New fields, so code using it never sees Nothing
    ''' unless it is reassigned.
    ''' </summary>
    Public WithEvents VisorListasPublico As New PELLAREL_FlowPanel
    Public LAST_INDENTIFICADOR_EPG As String = ""
    Dim BarraNavegacion_Abierta As Boolean = True
    Dim UltimoEstado_BarraNavegacion_Timeout As Integer = 0
    Dim UltimoEstado_Mouse_BarraNavegacion As String = "scroll"

    Dim Lista_Procesos_Reproduccion As New List(Of String)
    Dim UPDATES_CHECK_LAUNCHED As Boolean = False

    Dim icono_notificaciones As New NotifyIcon
    Dim DEBUG_MODE_ACTIVO As Boolean = False

    Dim Lista_SubProcesos As New List(Of String)

#Region "SCRIPTS DE RENDIMIENTO Y ADAPTADORES A EDICIONES CHINAS"

    Dim AnimarIndicadorCarga As Boolean = True
    Dim PerritoCargando_Panel As New Panel
    Dim PerritoCargando As New PictureBox

    ''' <summary>
    ''' Size values for list items, kept as fields so every member of the class reads the same
    ''' value.
    ''' </summary>
    Dim TAMAÑO_ITEMS As Integer = 50
    Dim TAMAÑO_FUENTE_ITEMS As Integer = 10

    ''' <summary>
    ''' Fonts loaded here work only while this collection lives, so it is a form-level field and not
    ''' a local. Mono draws nothing with a family of this collection, so fonts are made from the
    ''' installed family of the same name.
    ''' </summary>
    Dim CONTENEDOR_FUENTES_CUSTOM As New System.Drawing.Text.PrivateFontCollection

#End Region

    ''' <summary>
    ''' Five separate worker instances; each has its own events, so their work and completion
    ''' handlers stay apart.
    ''' </summary>
    Public WithEvents BW_TRANSISTOR_REPRODUCCION_LS_YTDL As New ExtendedBackgroundWorker
    Public WithEvents BW_DescargaLogos As New ExtendedBackgroundWorker
    Public WithEvents BW_CargarCodigo_Lista As New ExtendedBackgroundWorker
    Public WithEvents BW_Plugins As New ExtendedBackgroundWorker
    Public WithEvents BW_EPG As New ExtendedBackgroundWorker

    Dim ACCIONES_AVANZADAS_PLUGIN As Boolean = False
    Dim EPG_BUTTON_ACCION_PLUGIN As Boolean = False

#Region "Historial Navegacion"
    ''' <summary>
    ''' Created in code and not by the designer, so they must be added to a parent control before
    ''' they can be seen.
    ''' </summary>
    Dim Historial_Navegacion As New ListBox
    Dim Contenedor_Historiales_Navegacion As New Panel
#End Region

#Region "VARIABLES TEMPORALES"

    Dim habilitar_edicion_labelbusqueda As Boolean = False

    Dim modo_inmersivo_activado As Boolean = False
    Dim reproductor_esta_cargando As Boolean = True
    ''' <summary>
    ''' Process objects created up front and held for the form's lifetime; the same instance can be
    ''' configured and started again later.
    ''' </summary>
    Dim MPV_Player As New Process
    Dim Livestreamer As New Process
    ''' <summary>
    ''' "NOT_SELECTED" marks that no quality has been chosen yet for that tool.
    ''' </summary>
    Dim Calidad_Actual_YouTubeDL As String = "NOT_SELECTED"
    Dim Calidad_Actual_Livestreamer As String = "NOT_SELECTED"
#End Region

    '----------------------- CONSTRUCTORES E INSTANCIAS -----------------------

    Public Sub New()

        InitializeComponent()
        ' Together these flags make WinForms paint the form itself in WM_PAINT into an off-screen
        ' buffer, which cuts flicker on redraw; UpdateStyles then applies the changed styles to
        ' the existing window.
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.UpdateStyles()

    End Sub

#Region "Opciones de Descarga"

    Public WithEvents Descargador_Logos As New FIXEDTIMEOUT_WEBCLIENT
    Public WithEvents Descargador_HTML As New FIXEDTIMEOUT_WEBCLIENT


    '----------------------------- AGENTE DE USUARIO -------------------------------

    Dim UserAgent_1 As String = "Mozilla/5.0 (Android; Mobile; rv:30.0) Gecko/30.0 Firefox/30.0"
    ''' <summary>
    ''' Fixed header values, each naming a different client and platform, for requests that need to
    ''' present one.
    ''' </summary>
    Dim UserAgent_2 As String = "Dalvik/1.6.0 (Linux; U; Android 4.4.2; TegraNote-P1640 Build/KOT49H)"
    Dim UserAgent_3 As String = "Mozilla/5.0 (Windows NT 6.3; rv:36.0) Gecko/20100101 Firefox/36.0"
    Dim UserAgent_4 As String = "Mozilla/5.0 (Linux; Android 4.3)"


#End Region


    '----------------------------- VARIABLES -------------------------------
    Dim ultimo_item_lista_clickeado As New Object
    ''' <summary>
    ''' Stays "Desconocida" until something assigns the real build version.
    ''' </summary>
    Dim version_compilacion As String = "Desconocida"
End Class
