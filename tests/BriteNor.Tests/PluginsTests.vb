Imports System.IO.Compression
Imports System.Reflection
Imports BriteNor

''' <summary>
''' Plugins: the Plugins category, running a plugin through the plugin runner, the item menu, an
''' EPG answered by a plugin and the update check. The plugins are the store and the tests' own
''' (tests/plugins/PluginPrueba: "Lista de prueba", which answers a list).
''' </summary>
Public Class PluginsTests

    ''' <summary>
    ''' The test binaries' folder, where the store and the tests' plugin binaries are read from.
    ''' </summary>
    Private Shared ReadOnly Binarios As String = AppDomain.CurrentDomain.BaseDirectory
    Private Shared ReadOnly ClicIzquierdo As New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)

    ''' <summary>An installed app folder with the store and the tests' plugin dropped in Plugins.</summary>
    Private Shared Function CarpetaConPlugins() As String
        Dim carpeta = Programa.CarpetaInstalada()
        Directory.CreateDirectory(Path.Combine(carpeta, "Plugins"))
        ' The binaries are dropped loose as PELLAREL_PLUGIN_<name> files; the app installs them
        ' itself when it lists or runs plugins.
        File.Copy(Path.Combine(Binarios, "PELLAREL_PLUGIN_STORE.dll"), Path.Combine(carpeta, "Plugins/PELLAREL_PLUGIN_STORE.dll"))
        File.Copy(Path.Combine(Binarios, "PELLAREL_PLUGIN_PRUEBA.exe"), Path.Combine(carpeta, "Plugins/PELLAREL_PLUGIN_PRUEBA.exe"))
        Return carpeta
    End Function

    Private Shared Sub AbrirPlugins(ventana As Inicio)
        ventana.Categoria_Clickeada(ventana.Button9, ClicIzquierdo)
        Programa.EsperarLibre(ventana)
    End Sub

    Private Shared Sub Clic(ventana As Inicio, texto As String, Optional boton As MouseButtons = MouseButtons.Left)
        ' Waiting after the click lets the plugin run and the listing finish before any assertion.
        Programa.Clic(ventana, texto, boton)
        Programa.EsperarLibre(ventana)
    End Sub

    ''' <summary>The actions the tests' plugin was asked, in order.</summary>
    Private Shared Function Acciones(carpeta As String) As String()
        ' The tests' plugin writes each action it is asked into this file in the app folder;
        ' ReadAllLines throws if the plugin was never run.
        Return File.ReadAllLines(Path.Combine(carpeta, "acciones_prueba.txt"))
    End Function

    Private Shared Function Ordenados(textos As IEnumerable(Of String)) As String()
        ' Ordinal order makes the listing comparable whatever order the plugins come in, e.g.
        ' "Tienda" sorts before "UPDATER (OCULTO)".
        Return textos.OrderBy(Function(t) t, StringComparer.Ordinal).ToArray()
    End Function

    <Fact>
    Public Sub LaCategoriaPlugins_InstalaCadaPluginSoltadoEnSuCarpeta_YLoListaPorSuNombre()
        Dim carpeta = CarpetaConPlugins()
        ' A zip dropped under a plugin name, holding both an executable and a library as
        ' Plugin.exe and Plugin.dll.
        Using zip = ZipFile.Open(Path.Combine(carpeta, "Plugins/PELLAREL_PLUGIN_otra_prueba.zip"), ZipArchiveMode.Create)
            zip.CreateEntryFromFile(Path.Combine(Binarios, "PELLAREL_PLUGIN_PRUEBA.exe"), "Plugin.exe")
            zip.CreateEntryFromFile(Path.Combine(Binarios, "PELLAREL_PLUGIN_STORE.dll"), "Plugin.dll")
        End Using
        Dim ventana = Programa.Arrancar(carpeta)

        AbrirPlugins(ventana)

        ' PRUEBA and OTRA_PRUEBA are the same executable, so "Lista de prueba" appears twice; the
        ' store is listed as Tienda.
        Assert.Equal({"Lista de prueba", "Lista de prueba", "Tienda"}, Ordenados(Programa.Items(ventana)))
        Assert.Equal("PELLAREL_CATEGORY_BROWSE://Button9", ventana.Obtener_URL_Historial())
        Dim plugins = Path.Combine(carpeta, "Plugins")
        ' Nothing stays loose in Plugins: each dropped file or zip goes into a folder named by the
        ' part after PELLAREL_PLUGIN_, upper-cased, so otra_prueba becomes OTRA_PRUEBA.
        Assert.Empty(Directory.GetFiles(plugins))
        ' UPDATER is present too, although the test dropped no such plugin.
        Assert.Equal({"OTRA_PRUEBA", "PRUEBA", "STORE", "UPDATER"}, Ordenados(Directory.GetDirectories(plugins).Select(Function(d) Path.GetFileName(d))))
        For Each instalado In {"STORE/Plugin.dll", "PRUEBA/Plugin.exe", "OTRA_PRUEBA/Plugin.exe"}
            Assert.True(File.Exists(Path.Combine(plugins, instalado)), instalado)
        Next
        ' A zip holding both keeps the executable.
        Assert.False(File.Exists(Path.Combine(plugins, "OTRA_PRUEBA/Plugin.dll")))
    End Sub

    <Fact>
    Public Sub UnPluginSinNombre_SeListaOcultoSoloSiSeMuestranLosOcultos_YCadaNombreSeGuardaHastaQueCambiaSuArchivo()
        Dim carpeta = CarpetaConPlugins()
        ' A damaged plugin: the runner fails on it and prints no name.
        Programa.Escribir(carpeta, "Plugins/PELLAREL_PLUGIN_ROTO.dll", "")
        Dim ventana = Programa.Arrancar(carpeta)
        AbrirPlugins(ventana)
        ' The damaged plugin, having no name, is not listed, and neither is UPDATER.
        Assert.Equal({"Lista de prueba", "Tienda"}, Ordenados(Programa.Items(ventana)))

        ventana.Escribir_Settings("Archivos/Opciones.PELLAREL", "MOSTRAR_PLUGINS_OCULTOS", "Habilitado")
        ' A name file in PRUEBA's folder gives the name without running the plugin.
        File.WriteAllText(Path.Combine(carpeta, "Plugins/PRUEBA/PLUGIN_NAME.txt"), "Nombre guardado")
        AbrirPlugins(ventana)
        ' With hidden plugins shown, each one without a name is listed by its folder plus "
        ' (OCULTO)", and PRUEBA shows the saved name.
        Assert.Equal({"Nombre guardado", "ROTO (OCULTO)", "Tienda", "UPDATER (OCULTO)"}, Ordenados(Programa.Items(ventana)))

        ' Changing the executable's write time makes the saved name stale, so the plugin is asked
        ' again and answers "Lista de prueba".
        File.SetLastWriteTimeUtc(Path.Combine(carpeta, "Plugins/PRUEBA/Plugin.exe"), Date.UtcNow.AddDays(-1))
        AbrirPlugins(ventana)
        Assert.Equal({"Lista de prueba", "ROTO (OCULTO)", "Tienda", "UPDATER (OCULTO)"}, Ordenados(Programa.Items(ventana)))
    End Sub

    <Fact>
    Public Sub UnPluginQueRespondeUnaLista_LaAbreEnLaPestaña_YUnaRespuestaDeMensaje_SeMuestra()
        Dim carpeta = CarpetaConPlugins()
        Dim ventana = Programa.Arrancar(carpeta)
        AbrirPlugins(ventana)

        Clic(ventana, "Lista de prueba")

        Assert.Equal({"Canal Uno", "Deportes", "Aviso"}, Programa.Items(ventana))
        Assert.Equal("Lista de prueba", ventana.ULTIMA_PESTAÑA_CLICKEADA.Text)
        ' The history URL is the plugin's scheme followed by the action it was asked.
        Assert.Equal("PELLAREL_PLUGIN_PRUEBA://INICIO://SAFE", ventana.Obtener_URL_Historial())
        ' The Aviso item asks the plugin for MENSAJE, and its answer is shown as a message titled
        ' by the item.
        Clic(ventana, "Aviso")
        Assert.Equal({"Aviso: Hola desde el plugin"}, Programa.Dialogos)
        Assert.Equal({"INICIO://SAFE", "MENSAJE"}, Acciones(carpeta))
    End Sub

    <Fact>
    Public Sub LasMarcasDeCategoriaYDeBusqueda_NoLleganAlPlugin_YFiltranSuLista()
        Dim carpeta = CarpetaConPlugins()
        Dim ventana = Programa.Arrancar(carpeta)
        AbrirPlugins(ventana)
        Clic(ventana, "Lista de prueba")

        Clic(ventana, "Deportes")
        Assert.Equal({"Canal Dos"}, Programa.Items(ventana))

        ventana.TextBox1.Text = "CANAL"
        ' The full-search handler is private, so it is invoked by reflection with no sender or
        ' arguments after the text is typed.
        GetType(Inicio).GetMethod("FullSearchBTN_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ventana, {Nothing, Nothing})
        Programa.EsperarLibre(ventana)
        ' CANAL matches both channels regardless of case and searches the whole list, not only
        ' Deportes.
        Assert.Equal({"Canal Uno", "Canal Dos"}, Programa.Items(ventana))
        ' With False the URL keeps the full-search mark around the typed text.
        Assert.Equal("PELLAREL_PLUGIN_PRUEBA://INICIO://SAFE[PELLAREL_LIST_SELECTED_FULLSEARCH]CANAL[/PELLAREL_LIST_SELECTED_FULLSEARCH]", ventana.Obtener_URL_Historial(False))
        Assert.Equal({"INICIO://SAFE", "INICIO://SAFE", "INICIO://SAFE"}, Acciones(carpeta))
    End Sub

    <Fact>
    Public Sub UnPluginEnCurso_MuestraSuEstado_YTerminaConUnClicEnLaBarraDeEstado_OCuandoLoPide()
        Dim carpeta = CarpetaConPlugins()
        Dim ventana = Programa.Arrancar(carpeta)

        ' Run before any listing: the dropped plugin is installed by its run.
        ventana.ItemLista_Fake_Click("Lento", "PELLAREL_PLUGIN_PRUEBA://ESPERAR", ClicIzquierdo)
        ' ESPERAR makes the plugin wait, and the status bar shows "Buscando canales" while it
        ' runs.
        Programa.Esperar(Function() ventana.toolstrip3.Visible AndAlso ventana.toolstriplabel5.Text = "Buscando canales")
        ' The runner process is kept before the run is stopped, so its exit can be checked
        ' afterwards.
        Dim runner As Process = Programa.Campo(ventana, "PLUGINS_PARSER_PROCESS")
        ' OnMouseUp is protected on Control, so it is invoked by reflection to imitate a click on
        ' the status label.
        GetType(Control).GetMethod("OnMouseUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ventana.toolstriplabel5, {ClicIzquierdo})
        Assert.False(ventana.BW_Plugins.IsBusy)
        Assert.False(ventana.toolstrip3.Visible)
        ' The click also ends the runner process, within 5 seconds.
        Assert.True(runner.WaitForExit(5000))

        ' Without the plugin's request to end, the run would last past the wait.
        ventana.ItemLista_Fake_Click("Lento", "PELLAREL_PLUGIN_PRUEBA://SALIR", ClicIzquierdo)
        Programa.EsperarLibre(ventana)
        runner = Programa.Campo(ventana, "PLUGINS_PARSER_PROCESS")
        Assert.True(runner.WaitForExit(5000))
        Assert.Equal({"ESPERAR", "SALIR"}, Acciones(carpeta))
        ' The first run installed the dropped plugin into its PRUEBA folder.
        Assert.True(File.Exists(Path.Combine(carpeta, "Plugins/PRUEBA/Plugin.exe")))
    End Sub

    <Fact>
    Public Sub UnPluginQueNoEstaInstalado_SeAvisa()
        Dim ventana = Programa.Arrancar(Programa.CarpetaInstalada())

        ' No plugin named NO_EXISTE is installed; the notice shows the name with its underscore
        ' turned into a space.
        ventana.ItemLista_Fake_Click("Falta", "PELLAREL_PLUGIN_NO_EXISTE://INICIO://SAFE", ClicIzquierdo)
        Programa.EsperarLibre(ventana)

        Assert.Equal({"PELLAREL Testing: El plugin solicitado (NO EXISTE) no esta instalado."}, Programa.Dialogos)
    End Sub

    <Fact>
    Public Sub ElMenuDeUnPlugin_OfreceSusAccionesAvanzadas_YLoDesinstala()
        Dim carpeta = CarpetaConPlugins()
        Dim ventana = Programa.Arrancar(carpeta)
        AbrirPlugins(ventana)
        Clic(ventana, "Lista de prueba")

        ' The two answers are used in order: the first for the app's item menu, the second for the
        ' menu the plugin answers.
        Programa.Respuestas.Enqueue("Acciones avanzadas")
        Programa.Respuestas.Enqueue("Ver ficha")
        Clic(ventana, "Canal Uno", MouseButtons.Right)
        ' The plugin runs in the background, so the test waits for all three dialogs: the item
        ' menu, the plugin's menu and the record it shows.
        Programa.Esperar(Function() Programa.Dialogos.Count = 3)
        Assert.EndsWith("|Copiar URL|Acciones avanzadas", Programa.Dialogos(0))
        ' The plugin's answer is offered as the menu of an item, with its own entries.
        Assert.StartsWith("Canal Uno: Reproducir|", Programa.Dialogos(1))
        Assert.EndsWith("|Ver ficha", Programa.Dialogos(1))
        Assert.Equal("Ver ficha: Ficha de uno", Programa.Dialogos(2))
        Assert.Equal({"INICIO://SAFE", "CANAL://uno"}, Acciones(carpeta))

        AbrirPlugins(ventana)
        Programa.Respuestas.Enqueue("Desinstalar plugin")
        Clic(ventana, "Lista de prueba", MouseButtons.Right)
        ' In the Plugins category, an item's menu ends with Desinstalar plugin, and choosing it
        ' deletes the plugin's folder.
        Assert.EndsWith("|Acciones avanzadas|Desinstalar plugin", Programa.Dialogos(3))
        Assert.False(Directory.Exists(Path.Combine(carpeta, "Plugins/PRUEBA")))
        Programa.Respuestas.Enqueue("Desinstalar plugin")
        ' The item is still in the list, so it can be clicked again; that second uninstall reports
        ' the plugin as not installed.
        Clic(ventana, "Lista de prueba", MouseButtons.Right)
        Assert.Equal("PELLAREL Testing: El plugin solicitado (PRUEBA) no esta instalado.", Programa.Dialogos.Last())
    End Sub

    <Fact>
    Public Sub LaGuiaDeUnaListaDePlugin_SePideAlPlugin_YSeMuestraComoEnElVisorDeEPG()
        Dim carpeta = CarpetaConPlugins()
        Dim ventana = Programa.Arrancar(carpeta)
        AbrirPlugins(ventana)
        Clic(ventana, "Lista de prueba")
        ' Opening the list stores in EPG_Config, under the list's URL, the plugin's EPG URL
        ' carrying the update-date mark.
        Assert.Equal("PELLAREL_PLUGIN_PRUEBA://EPG://[PELLAREL_EPG_UPDATE_DATE=00000000]", ventana.Leer_Settings("Archivos/EPG_Config.PELLAREL", "PELLAREL_PLUGIN_PRUEBA://INICIO://SAFE"))

        ' The EPG marker is the item's first child control; its MouseUp handler is called
        ' directly.
        ventana.EPG_ADVICE_MouseUp(Programa.Item(ventana, "Canal Uno").Controls(0), ClicIzquierdo)
        Programa.Esperar(Function() Programa.Dialogos.Count = 1)

        Assert.StartsWith("Visor EPG (uno): ", Programa.Dialogos(0))
        Assert.Contains("Ahora: (", Programa.Dialogos(0))
        Assert.Contains(vbNewLine & "Noticiero" & vbNewLine & "Todo el dia", Programa.Dialogos(0))
        Assert.Equal({"INICIO://SAFE", "EPG://uno"}, Acciones(carpeta))
    End Sub

    <Fact>
    Public Sub UnArranque_PasadoElIntervaloDesdeLaUltimaBusqueda_CorreElActualizadorUnaVez_YGuardaLaFecha()
        ' Dates are written as MM/dd/yyyy, the form the settings file keeps them in.
        Dim hoy = Date.Now.ToString("MM/dd/yyyy")
        ' With a one-week interval, a last check 7 days ago is due and one 6 days ago is not.
        For Each dias In {7, 6}
            Dim carpeta = Programa.CarpetaInstalada()
            Programa.Escribir(carpeta, "Archivos/Opciones.PELLAREL", "AUTO_UPDATES_LASTCHECK=" & Date.Now.AddDays(-dias).ToString("MM/dd/yyyy") & vbCrLf & "AUTO_UPDATES_INTERVAL=1 semana" & vbCrLf)

            Dim ventana = Programa.Arrancar(carpeta)

            If dias = 7 Then
                ' A due check runs the updater once, shows its result and saves today as the last
                ' check.
                Assert.Equal({"PELLAREL Updater: Componentes instalados. No hay actualizaciones disponibles."}, Programa.Dialogos)
                Assert.Equal(hoy, ventana.Leer_Settings("Archivos/Opciones.PELLAREL", "AUTO_UPDATES_LASTCHECK"))
            Else
                Assert.Empty(Programa.Dialogos)
                ' When no check is due the updater is never installed, so its folder does not
                ' exist.
                Assert.False(Directory.Exists(Path.Combine(carpeta, "Plugins/UPDATER")))
            End If
            ' Either way the start view lists the same two entries.
            Assert.Equal({"Abrir una carpeta", "Abrir una URL o un archivo"}, Programa.Items(ventana))
        Next
    End Sub

    <Fact>
    Public Sub UnArranqueTrasUnaActualizacion_BorraElActualizador_AvisaLaNuevaVersion_YBuscaActualizaciones()
        Dim carpeta = Programa.CarpetaInstalada()
        ' An empty MAIN_PELLAREL_UPDATE.exe in the app folder marks an update just finished; the
        ' start deletes it.
        Programa.Escribir(carpeta, "MAIN_PELLAREL_UPDATE.exe", "")
        Programa.Escribir(carpeta, "Archivos/Updater/BriteNor", "7.1")
        ' The notice is a balloon that closes by itself; it is read while it is open.
        Dim avisos As New List(Of String)
        ' The balloon is a non-public nested type of NotifyIcon, so it is found by name and its
        ' title and text fields are read by reflection.
        Dim globo = GetType(NotifyIcon).GetNestedType("BalloonWindow", BindingFlags.NonPublic)
        Dim vigia As New Timer With {.Interval = 20}
        ' Every 20 ms the timer collects open balloons while Arrancar pumps messages; one balloon
        ' is seen over many ticks, hence Distinct before Single.
        AddHandler vigia.Tick, Sub() avisos.AddRange(Application.OpenForms.OfType(Of Form).Where(Function(f) f.GetType() Is globo).Select(Function(f) CStr(Programa.Campo(f, "title")) & ": " & CStr(Programa.Campo(f, "text"))))
        vigia.Start()

        Dim ventana = Programa.Arrancar(carpeta)
        vigia.Stop()

        Assert.False(File.Exists(Path.Combine(carpeta, "MAIN_PELLAREL_UPDATE.exe")))
        Assert.Equal("Aviso: Compilacion actualizada a la version 7.1", avisos.Distinct().Single())
        Assert.Equal({"PELLAREL Updater: Componentes instalados. No hay actualizaciones disponibles."}, Programa.Dialogos)
        Assert.Equal(Date.Now.ToString("MM/dd/yyyy"), ventana.Leer_Settings("Archivos/Opciones.PELLAREL", "AUTO_UPDATES_LASTCHECK"))
    End Sub

    <Fact>
    Public Sub LasLineasDelEjecutorDePlugins_DanElNombre_ElEstadoAparte_YLaRespuestaDeVariasLineas()
        Dim ventana As Inicio = Nothing
        ' DataReceivedEventArgs has no public constructor, so it is built by reflection and passed
        ' to the handler as a runner's output line; the lambda reads ventana when it runs, so it
        ' follows each new window.
        Dim Linea = Sub(texto As String) ventana.PluginsParserOutputHandler(Nothing,
            Activator.CreateInstance(GetType(DataReceivedEventArgs), BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {texto}, Nothing))

        ventana = New Inicio()
        Linea("CURRENT_PELLAREL_PLUGIN_NAME://Tienda")
        ' A name line completes the answer at once, with the name as the answer string.
        Assert.True(Programa.Campo(ventana, "DEVOLUCION_PLUGINS_PARSER_READY"))
        Assert.Equal("Tienda", Programa.Campo(ventana, "DEVOLUCION_PLUGINS_PARSER_STRING"))

        ' A fresh window, so state left by the name line does not carry into the next case.
        ventana = New Inicio()
        ' The status line is stored apart; "ruido" and Nothing are sent before the response
        ' starts; inside the response an empty line is kept.
        For Each texto In {"CURRENT_PELLAREL_PLUGIN_STATUS://Paso 1", "ruido", Nothing, "[CURRENT_PELLAREL_PLUGIN_RESPONSE]#EXTM3U", "", "#EXTINF:-1,A"}
            Linea(texto)
        Next
        ' The response is not complete until its closing tag arrives.
        Assert.False(Programa.Campo(ventana, "DEVOLUCION_PLUGINS_PARSER_READY"))
        Assert.Equal("Paso 1", Programa.Campo(ventana, "DEVOLUCION_PLUGINS_PARSER_STATUS"))
        Linea("http://127.0.0.1:9/a[/CURRENT_PELLAREL_PLUGIN_RESPONSE]")
        Assert.True(Programa.Campo(ventana, "DEVOLUCION_PLUGINS_PARSER_READY"))
        ' The text before the closing tag is the last line, and the lines are joined by CRLF, so
        ' the empty line becomes a blank line.
        Assert.Equal("#EXTM3U" & vbCrLf & vbCrLf & "#EXTINF:-1,A" & vbCrLf & "http://127.0.0.1:9/a", Programa.Campo(ventana, "DEVOLUCION_PLUGINS_PARSER_STRING"))
    End Sub

End Class
