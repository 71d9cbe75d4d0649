Imports System.Drawing
Imports BriteNor

''' <summary>
''' The Options category: each setting with its value, a choice stored and applied at once; and the
''' settings file and colour schemes beneath it.
''' </summary>
Public Class OpcionesTests

    ''' <summary>
    ''' One left-button press with zero clicks' position and wheel delta, reused for every simulated
    ''' click on a navigation button.
    ''' </summary>
    Private Shared ReadOnly Clic_Izquierdo As New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)

    ''' <summary>Opens a section of Opciones from the navigation bar.</summary>
    Private Shared Sub AbrirSeccion(ventana As Inicio, seccion As String)
        ' Button7 opens the Opciones category, whose items are the sections Aplicacion, Streamlink
        ' and Reproductor MPV; each wait lets the listing finish before the next item is looked up
        ' by its text.
        ventana.Categoria_Clickeada(ventana.Button7, Clic_Izquierdo)
        Programa.EsperarLibre(ventana)
        ' The section is found by its exact text, so a name not in the list makes the lookup
        ' throw.
        Programa.Clic(ventana, seccion)
        Programa.EsperarLibre(ventana)
    End Sub

    ''' <summary>Clicks the setting shown as "item" and chooses "valor" in the menu it offers.</summary>
    Private Shared Sub Elegir(ventana As Inicio, item As String, valor As String)
        ' The answer is queued before the click because the menu opens during the click and is
        ' answered from the queue by Programa's timer; an empty queue answers "" and the menu is
        ' cancelled.
        Programa.Respuestas.Enqueue(valor)
        ' The item text is "label: current value", so once a setting changes, a later call must
        ' use the text with the new value.
        Programa.Clic(ventana, item)
        Programa.EsperarLibre(ventana)
    End Sub

    <Fact>
    Public Sub ElegirAzulEnOpciones_LoGuarda_PintaLaVentana_YMuestraElValorNuevo()
        Dim carpeta = Programa.CarpetaInstalada()
        Dim ventana = Programa.Arrancar(carpeta)
        ventana.Categoria_Clickeada(ventana.Button7, Clic_Izquierdo)
        Programa.EsperarLibre(ventana)
        ' Items reads the viewer's controls in reverse, giving the sections top to bottom.
        Assert.Equal({"Aplicacion", "Streamlink", "Reproductor MPV"}, Programa.Items(ventana))

        Programa.Clic(ventana, "Aplicacion")
        Programa.EsperarLibre(ventana)
        Elegir(ventana, "Color de la aplicacion: Original", "Azul")

        ' The menu is recorded as its title, which is the clicked item's text, followed by every
        ' choice joined by "|"; Azul is the fourth.
        Assert.Equal("Color de la aplicacion: Original: Original|Violeta|Rojo|Azul|Verde|Negro|Elegir color", Programa.Dialogos.Last())
        ' The choice is stored at once as a "KEY=value" line ended by CRLF.
        Assert.Contains("PELLAREL_APP_COLOR=Azul" & vbCrLf, File.ReadAllText(Path.Combine(carpeta, "Archivos/Opciones.PELLAREL")))
        ' Azul paints Panel1 (0,0,35) and the viewer each channel 10 higher, (10,10,45), the same
        ' step the scheme test checks on Panel4.
        Assert.Equal(Color.FromArgb(0, 0, 35), ventana.Panel1.BackColor)
        Assert.Equal(Color.FromArgb(10, 10, 45), ventana.VisorListasPublico.BackColor)
        ' The item is rebuilt at once with the new value in its text.
        Assert.Equal("Color de la aplicacion: Azul", Programa.Items(ventana)(0))
        ventana.Close()
    End Sub

    <Fact>
    Public Sub CadaAjusteSeAplicaAlElegirlo_LosDelReproductorAlReproducir_YCancelarNoGuardaNada()
        Dim carpeta = Programa.CarpetaInstalada()
        Dim fondo = Path.Combine(carpeta, "fondo.png")
        Using imagen As New Bitmap(8, 8)
            imagen.Save(fondo)
        End Using
        ' Appending keeps the line CarpetaInstalada wrote, so the window starts with that
        ' background image.
        File.AppendAllText(Path.Combine(carpeta, "Archivos/Opciones.PELLAREL"), "PELLAREL_BACKGROUND_IMAGE=" & fondo & vbCrLf)
        Dim ventana = Programa.Arrancar(carpeta)
        AbrirSeccion(ventana, "Aplicacion")

        Assert.NotNull(ventana.VisorListasPublico.BackgroundImage)
        ' The item text carries the image path itself, so it is built from fondo.
        Elegir(ventana, "Imagen de fondo: " & fondo, "Ninguna")
        Assert.Null(ventana.VisorListasPublico.BackgroundImage)
        ' Ninguna clears both the shown image and the field that holds the current one.
        Assert.Null(ventana.VISORLISTASPUBLICO_BACKGROUNDIMAGE_ACTUAL)
        Elegir(ventana, "Tamaño de los items: Medio", "Grande")
        ' Grande makes each item 110 pixels high; the item is found by its new text.
        Assert.Equal(110, Programa.Item(ventana, "Tamaño de los items: Grande").Height)
        Elegir(ventana, "Estilo de los items: Original", "Cuadricula")
        ' Cuadricula switches the viewer to FLOW mode; Repetido below sets the TILE style.
        Assert.Equal("FLOW", ventana.VisorListasPublico.MODO)
        Elegir(ventana, "Ajuste de la imagen de fondo: Escalado", "Repetido")
        Assert.Equal("TILE", ventana.VisorListasPublico.BACKGROUNDIMAGE_STYLE)
        Elegir(ventana, "Indicador de carga: Nyan Cat", "Ninguno")
        Assert.Null(CType(Programa.Campo(ventana, "PerritoCargando"), PictureBox).Image)
        Elegir(ventana, "Animar el indicador de carga: Habilitado", "Deshabilitado")
        Assert.False(CBool(Programa.Campo(ventana, "AnimarIndicadorCarga")))
        ' Ventana restores the window to Normal at once, not only on a later start.
        Elegir(ventana, "Estado inicial de la ventana: Maximizado", "Ventana")
        Assert.Equal(FormWindowState.Normal, ventana.WindowState)
        ' The settings are read before a cancelled choice so the file can be compared after it.
        Dim ajustes = File.ReadAllText(Path.Combine(carpeta, "Archivos/Opciones.PELLAREL"))
        ' An empty answer cancels the menu, and the file must stay exactly as it was.
        Elegir(ventana, "Color de los iconos: Original", "")
        Assert.Equal(ajustes, File.ReadAllText(Path.Combine(carpeta, "Archivos/Opciones.PELLAREL")))

        ' The player's settings take effect when playback starts, so the test builds MPV's
        ' arguments instead of playing and looks only for " --fs".
        AbrirSeccion(ventana, "Reproductor MPV")
        Elegir(ventana, "Estado inicial: Ventana", "Pantalla completa")
        Assert.Contains(" --fs", ventana.ConfigurarArgumentosMPV("", "Canal", False, False, False, False))
        ventana.Close()
    End Sub

    <Fact>
    Public Sub LeerSettings_DaLoGuardado_SinoEscribeYDaElDefecto_YEscribirReemplazaSoloSuClave()
        ' A window that is created but never shown is enough for the settings methods.
        Dim ventana As New Inicio
        ' The folder is new, so neither the settings file nor its Archivos folder exists yet.
        Dim archivo = Path.Combine(Programa.CarpetaNueva(), "Archivos/Opciones.PELLAREL")

        ' Reading a missing key that has a default returns the default and writes it to the file,
        ' creating the file.
        Assert.Equal("Medio", ventana.Leer_Settings(archivo, "ITEM_SIZE"))
        Assert.Equal("ITEM_SIZE=Medio" & vbCrLf, File.ReadAllText(archivo))
        ' A key with no default reads as an empty string.
        Assert.Equal("", ventana.Leer_Settings(archivo, "ITEM_SORTING_X"))
        File.WriteAllText(archivo, "ITEM_SIZE_X=1" & vbCrLf & "ITEM_SIZE=Grande" & vbCrLf & "OSD_SCALE_SIZE=" & vbCrLf)
        ' Keys are matched whole: ITEM_SIZE_X=1 comes first, yet ITEM_SIZE reads Grande.
        Assert.Equal("Grande", ventana.Leer_Settings(archivo, "ITEM_SIZE"))
        ' An empty stored value counts as missing, so the default 150% is returned and written
        ' back, as the file check below shows.
        Assert.Equal("150%", ventana.Leer_Settings(archivo, "OSD_SCALE_SIZE"))

        ventana.Escribir_Settings(archivo, "ITEM_SIZE", "Extra Grande")
        ' Writing removes the key's old line and appends the new one at the end, keeping the other
        ' lines in their order.
        Assert.Equal("ITEM_SIZE_X=1" & vbCrLf & "OSD_SCALE_SIZE=150%" & vbCrLf & "ITEM_SIZE=Extra Grande" & vbCrLf, File.ReadAllText(archivo))
    End Sub

    <Fact>
    Public Sub LosEsquemasDeColor_PintanPanelesYVisor_YUnColorPropioSeAclaraSinPasarseDe255()
        Dim ventana As New Inicio
        ' Each tuple is a scheme with Panel1's RGB; Panel4 is each channel plus 10, e.g. Original
        ' (100,0,50) gives (110,10,60).
        For Each esquema In {("Original", 100, 0, 50), ("Violeta", 65, 0, 65), ("Rojo", 65, 0, 0), ("Azul", 0, 0, 35), ("Verde", 0, 50, 0), ("Negro", 5, 5, 5)}
            ventana.Cambiar_Color_Aplicacion(esquema.Item1)
            Assert.Equal(Color.FromArgb(esquema.Item2, esquema.Item3, esquema.Item4), ventana.Panel1.BackColor)
            Assert.Equal(Color.FromArgb(esquema.Item2 + 10, esquema.Item3 + 10, esquema.Item4 + 10), ventana.Panel4.BackColor)
        Next
        ' A custom colour is named by the prefix followed by the colour's ARGB integer.
        ventana.Cambiar_Color_Aplicacion("PELLAREL_CUSTOM_COLOR_" & Color.FromArgb(250, 100, 0).ToArgb())
        Assert.Equal(Color.FromArgb(250, 100, 0), ventana.Panel1.BackColor)
        ' A channel that would pass 255 is left as it was: 250 stays 250, while 100 becomes 110
        ' and 0 becomes 10.
        Assert.Equal(Color.FromArgb(250, 110, 10), ventana.Panel4.BackColor)
        Assert.Equal(Color.FromArgb(180, 20, 60), ventana.toolstrip3.BackColor)
        ' An unknown scheme name leaves the previous colours in place.
        ventana.Cambiar_Color_Aplicacion("Amarillo")
        Assert.Equal(Color.FromArgb(250, 100, 0), ventana.Panel1.BackColor)

        ventana.MANEJAR_COLOR_ICONOS_GENERICOS_BYSETTINGS("PELLAREL_CUSTOM_COLOR_" & Color.Gold.ToArgb())
        Assert.Equal(Color.Gold.ToArgb(), CType(Programa.Campo(ventana, "COLOR_ICONOS_GENERICOS"), Color).ToArgb())
        ' An empty value keeps the icon colour set before.
        ventana.MANEJAR_COLOR_ICONOS_GENERICOS_BYSETTINGS("")
        Assert.Equal(Color.Gold.ToArgb(), CType(Programa.Campo(ventana, "COLOR_ICONOS_GENERICOS"), Color).ToArgb())
        ventana.MANEJAR_COLOR_ICONOS_GENERICOS_BYSETTINGS("Original")
        Assert.Equal(-786310, CType(Programa.Campo(ventana, "COLOR_ICONOS_GENERICOS"), Color).ToArgb())
    End Sub

End Class
