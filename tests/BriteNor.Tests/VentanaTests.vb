Imports System.Drawing
Imports System.Reflection
Imports BriteNor

''' <summary>
''' Help and About, the keyboard shortcuts, closing the window and the settings migration at start.
''' </summary>
Public Class VentanaTests

    ''' <summary>A key released over the window, as the user types it.</summary>
    Private Shared Sub Tecla(ventana As Inicio, tecla As Keys)
        ' OnKeyUp is protected, so it is invoked through reflection. EsperarLibre then lets the
        ' shortcut's work finish before any assertion looks at the window.
        GetType(Control).GetMethod("OnKeyUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ventana, {New KeyEventArgs(tecla)})
        Programa.EsperarLibre(ventana)
    End Sub

    ''' <summary>The window's own closing handler, which Programa takes off the window.</summary>
    Private Shared Function Cerrar(ventana As Inicio) As FormClosingEventArgs
        Dim cierre As New FormClosingEventArgs(CloseReason.UserClosing, False)
        ' A fresh event-args object is passed in so that its Cancel flag can be read after the
        ' handler returns.
        GetType(Inicio).GetMethod("Inicio_FormClosing", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ventana, {ventana, cierre})
        Return cierre
    End Function

    <Fact>
    Public Sub F1AbreLaAyudaConLasTeclasDeBriteNorYDeMPV_YAcercaMuestraNombreYVersion()
        Dim carpeta = Programa.CarpetaInstalada()
        ' This version text is what the About page later shows as "Version 7.2".
        Programa.Escribir(carpeta, "Archivos/Updater/BriteNor", "7.2")
        Dim ventana = Programa.Arrancar(carpeta)

        Tecla(ventana, Keys.F1)
        Assert.Equal({"Atajos de BriteNor", "Atajos del reproductor MPV"}, Programa.Items(ventana))
        Programa.Clic(ventana, "Atajos de BriteNor")
        Programa.EsperarLibre(ventana)
        Assert.Contains("Ctrl+P: Opciones", Programa.Items(ventana))
        Assert.Contains("Alt+Enter (en Buscar): Buscar en toda la lista", Programa.Items(ventana))
        ' F1 again brings back the two help categories before the MPV list is opened.
        Tecla(ventana, Keys.F1)
        Programa.Clic(ventana, "Atajos del reproductor MPV")
        Programa.EsperarLibre(ventana)
        Assert.Contains("F: Pantalla completa", Programa.Items(ventana))

        ' The About button is pressed through the same left-click handler the category buttons
        ' use.
        ventana.Categoria_Clickeada(ventana.Button6, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
        Programa.EsperarLibre(ventana)
        Assert.Equal({"BriteNor", "Version 7.2"}, Programa.Items(ventana))
        ventana.Close()
    End Sub

    <Fact>
    Public Sub LosAtajosDelTeclado_HacenLoQueNombraSuComentario()
        Dim ventana = Programa.Arrancar(Programa.CarpetaInstalada())
        Tecla(ventana, Keys.Control Or Keys.P)
        Assert.Equal({"Aplicacion", "Streamlink", "Reproductor MPV"}, Programa.Items(ventana))
        Programa.Clic(ventana, "Reproductor MPV")
        Programa.EsperarLibre(ventana)

        Dim barra = ventana.VisorListasPublico.VerticalScroll
        ' PageDown from 0 moves by LargeChange and End goes to Maximum. PageUp then goes back one
        ' LargeChange, and Home returns to 0.
        Tecla(ventana, Keys.PageDown)
        Assert.Equal(barra.LargeChange, barra.Value)
        Tecla(ventana, Keys.End)
        Assert.Equal(barra.Maximum, barra.Value)
        Tecla(ventana, Keys.PageUp)
        Assert.Equal(barra.Maximum - barra.LargeChange, barra.Value)
        Tecla(ventana, Keys.Home)
        Assert.Equal(0, barra.Value)

        ventana.ActiveControl = Programa.Item(ventana, "Modo seguro: Deshabilitado")
        Tecla(ventana, Keys.Control Or Keys.C)
        Assert.Equal("PELLAREL_SETTING://MPV_SAFE_MODE=Habilitado|Deshabilitado", Clipboard.GetText())

        ' Alt+Up hides the search panel, Ctrl+F shows it and focuses the box, and Escape gives
        ' focus back to the list.
        Tecla(ventana, Keys.Alt Or Keys.Up)
        Assert.False(ventana.Panel1.Visible)
        Tecla(ventana, Keys.Control Or Keys.F)
        Assert.True(ventana.Panel1.Visible)
        Assert.True(ventana.TextBox1.Focused)
        Tecla(ventana, Keys.Escape)
        Assert.True(ventana.VisorListasPublico.Focused)

        ' The search box: Enter filters the list.
        ventana.TextBox1.Text = "osd"
        ' Enter is handled on key down in the search box itself, not on key up in the window, so
        ' OnKeyDown is invoked on TextBox1.
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ventana.TextBox1, {New KeyEventArgs(Keys.Enter)})
        ' On the MPV options page exactly four items match "osd"; the rest are hidden.
        Assert.Equal(4, ventana.VisorListasPublico.Controls.Cast(Of Control).Count(Function(item) item.Visible))

        Tecla(ventana, Keys.Control Or Keys.J)
        Assert.True(Global.BriteNor.My.MyProject.Forms.Descargas.Visible)
        ' The downloads form is hidden again so it does not stay visible once this test ends.
        Global.BriteNor.My.MyProject.Forms.Descargas.Hide()
        Tecla(ventana, Keys.Control Or Keys.L)
        Assert.EndsWith(": Recargar|Anclar a la barra de navegacion|Copiar URL", Programa.Dialogos.Last())
        ventana.Close()
    End Sub

    <Fact>
    Public Sub CerrarConDosPestañas_PreguntaAntes_YConNoLaVentanaSigue()
        Dim ventana = Programa.Arrancar(Programa.CarpetaInstalada())
        Tecla(ventana, Keys.Control Or Keys.T)
        Assert.Equal(2, ventana.Panel7.Controls.Count)
        ' Answering No to the close warning must set Cancel and leave the window visible.
        Programa.Respuestas.Enqueue(DialogResult.No)

        Assert.True(Cerrar(ventana).Cancel)

        Assert.Equal({"Aviso: Se procedera a cerrar todas las pestañas abiertas." & vbCrLf & "¿Continuar?"}, Programa.Dialogos)
        Assert.True(ventana.Visible)
        ventana.Close()
    End Sub

    ''' <summary>
    ''' Closing ends the process whatever the answer, so this test runs itself again in a process of
    ''' its own (told so by BRITENOR_CIERRE), which writes down each question before answering No.
    ''' </summary>
    <Fact>
    Public Sub CerrarConProcesosDeReproduccionYSinLimpiarlosAlSalir_PreguntaSiTerminarlos()
        ' In the child run this variable holds the path of the file where questions are written.
        Dim preguntas = Environment.GetEnvironmentVariable("BRITENOR_CIERRE")
        If preguntas IsNot Nothing Then
            Dim ventana = Programa.Arrancar(Programa.CarpetaInstalada())
            ' An entry built from this process's id makes the list non-empty, which is what brings
            ' up the cleanup question on closing.
            CType(Programa.Campo(ventana, "Lista_Procesos_Reproduccion"), List(Of String)).Add(Process.GetCurrentProcess().Id & ":")
            ' The Contestador timer is stopped so that only this test's timer answers the dialogs,
            ' after writing each one down.
            CType(GetType(Programa).GetField("Contestador", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), Timer).Stop()
            Dim anotador As New Timer With {.Interval = 50}
            AddHandler anotador.Tick, Sub()
                                          For Each pregunta In Application.OpenForms.OfType(Of MsgBox_YesNo_Custom).ToList()
                                              File.AppendAllText(preguntas, pregunta.Label1.Text & vbLf)
                                              pregunta.DialogResult = DialogResult.No
                                          Next
                                      End Sub
            anotador.Start()
            Cerrar(ventana)
            Return
        End If
        preguntas = Path.Combine(Programa.CarpetaNueva(), "preguntas.txt")
        ' The same test runner (the first command-line argument) is started under mono for this
        ' one method, with no parallel runs and no shadow copy.
        Dim hijo As New ProcessStartInfo("mono", String.Join(" ", {Environment.GetCommandLineArgs()(0), GetType(VentanaTests).Assembly.Location,
            "-method", "BriteNor.Tests.VentanaTests.CerrarConProcesosDeReproduccionYSinLimpiarlosAlSalir_PreguntaSiTerminarlos", "-parallel none -noshadow"})) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        hijo.EnvironmentVariables("BRITENOR_CIERRE") = preguntas
        Using proceso = Process.Start(hijo)
            Assert.True(proceso.WaitForExit(120000))
        End Using

        ' The file must hold exactly one line, so the cleanup question was asked once and nothing
        ' else was asked.
        Assert.Equal({"¿Limpiar procesos anexados de reproduccion?"}, File.ReadAllLines(preguntas))
    End Sub

    <Fact>
    Public Sub UnasOpcionesDeAntesDeLaVersion6_SeRespaldanYSeReinicianUnaSolaVez()
        Dim carpeta = Programa.CarpetaInstalada()
        Dim viejas = "PELLAREL_APP_COLOR=Verde" & vbCrLf & "AUTO_UPDATES_LASTCHECK=" & Date.Now.ToString("MM/dd/yyyy") & vbCrLf
        Programa.Escribir(carpeta, "Archivos/Opciones.PELLAREL", viejas)
        ' A reset marker of "5" at start leads to a backup under the _6 name, a marker of "6" and
        ' default settings.
        Programa.Escribir(carpeta, "Archivos/Opciones_RESET.PELLAREL", "5")

        Dim ventana = Programa.Arrancar(carpeta)
        Assert.Equal(viejas, File.ReadAllText(Path.Combine(carpeta, "Archivos/Opciones_BACKUP_6.PELLAREL")))
        Assert.Equal("6", File.ReadAllText(Path.Combine(carpeta, "Archivos/Opciones_RESET.PELLAREL")))
        Assert.Equal("Original", ventana.Leer_Settings(Path.Combine(carpeta, "Archivos/Opciones.PELLAREL"), "PELLAREL_APP_COLOR"))
        ventana.Close()

        ' With the marker now at "6" the old settings are kept, so Verde shows as the color (0,
        ' 50, 0).
        Programa.Escribir(carpeta, "Archivos/Opciones.PELLAREL", viejas)
        ventana = Programa.Arrancar(carpeta)
        Assert.Equal(Color.FromArgb(0, 50, 0), ventana.Panel1.BackColor)
        ventana.Close()
    End Sub

End Class
