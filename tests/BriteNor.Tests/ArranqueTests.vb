Imports BriteNor

''' <summary>
''' The start of the main window: the first run asks to fetch the components, a later start opens
''' the last category.
''' </summary>
Public Class ArranqueTests

    <Fact>
    Public Sub UnArranqueLuegoDeInstalar_EscribeSusArchivos_CreaLaPestaña_YAbreLaUltimaCategoria()
        ' CarpetaInstalada is expected to start with no dialog at all. The two tests below instead
        ' start from CarpetaNueva and queue one answer each.
        Dim carpeta = Programa.CarpetaInstalada()

        Dim ventana = Programa.Arrancar(carpeta)

        ' An installed folder must not ask again about fetching components.
        Assert.Empty(Programa.Dialogos)
        Assert.Contains("ULTIMA_CATEGORIA_VISITADA=Abrir fuente", File.ReadAllText(Path.Combine(carpeta, "Archivos/Opciones.PELLAREL")))
        For Each ayudante In {"Archivos/PELLAREL_PLUGINS_PARSER.exe", "Archivos/PELLAREL_CONSOLE_KILLER.exe", "Archivos/7zip/7za.exe", "Archivos/MaterialIcons-Regular.ttf", "Plugins/PELLAREL_PLUGIN_UPDATER.exe"}
            ' FileInfo.Length throws FileNotFoundException for a missing file. A missing helper
            ' therefore fails with that exception rather than with this assert's message.
            Assert.True(New FileInfo(Path.Combine(carpeta, ayudante)).Length > 0, ayudante)
        Next
        Assert.Equal(1, ventana.Panel7.Controls.Count)
        Assert.Equal({"Abrir una carpeta", "Abrir una URL o un archivo"}, Programa.Items(ventana))
        ' The options file and the history both record the last category, one by its title and one
        ' by its button.
        Assert.Equal("PELLAREL_CATEGORY_BROWSE://Button8", ventana.Obtener_URL_Historial())
        Assert.NotNull(ventana.Button8.Image)
    End Sub

    <Fact>
    Public Sub ElPrimerArranque_ConSi_InstalaYCorreElActualizador_YMarcaLaInstalacion()
        Dim carpeta = Programa.CarpetaNueva()
        For Each componente In Programa.Componentes
            Programa.Escribir(carpeta, componente, "")
        Next
        ' This Yes answers the first-run question that is checked below.
        Programa.Respuestas.Enqueue(DialogResult.Yes)

        Dim ventana = Programa.Arrancar(carpeta)
        ' The asserts below run only once the window lists its two items.
        Programa.Esperar(Function() Programa.Items(ventana).Length = 2)

        Assert.Equal("Aviso: Se procedera a descargar los componentes necesarios." & vbCrLf & "¿Continuar?", Programa.Dialogos(0))
        Assert.True(File.Exists(Path.Combine(carpeta, "Plugins/UPDATER/Plugin.exe")))
        Assert.False(File.Exists(Path.Combine(carpeta, "Plugins/PELLAREL_PLUGIN_UPDATER.exe")))
        Assert.True(File.Exists(Path.Combine(carpeta, "Archivos/Updater/FULL_INSTALLED")))
        ' The "/" in this custom format is the current culture's date separator. The expected text
        ' therefore follows the same culture as the stored value.
        Assert.Contains(Date.Now.ToString("MM/dd/yyyy"), ventana.Leer_Settings("Archivos/Opciones.PELLAREL", "AUTO_UPDATES_LASTCHECK"))
        Assert.Equal({"Abrir una carpeta", "Abrir una URL o un archivo"}, Programa.Items(ventana))
    End Sub

    <Fact>
    Public Sub ElPrimerArranque_ConNo_CierraElPrograma()
        Dim carpeta = Programa.CarpetaNueva()
        Programa.Respuestas.Enqueue(DialogResult.No)

        Dim ventana = Programa.Arrancar(carpeta)

        Assert.Single(Programa.Dialogos)
        ' Either a disposed window or a hidden one counts as closed.
        Assert.True(ventana.IsDisposed Or Not ventana.Visible)
        Assert.False(File.Exists(Path.Combine(carpeta, "Archivos/Updater/FULL_INSTALLED")))
        ' Answering No must leave neither the install marker nor the updater's folder behind.
        Assert.False(Directory.Exists(Path.Combine(carpeta, "Plugins/UPDATER")))
    End Sub

End Class
