Imports System.Reflection
Imports BriteNor

''' <summary>
''' Starts BriteNor's main window the way My.Application does (its default instance), in an app
''' folder of the test's own, and answers its dialogs from a queue the test fills.
''' </summary>
Public Class Programa

    Public Shared ReadOnly Componentes As String() = {"Archivos/MPV/mpv.exe", "Archivos/MPV/youtube-dl.exe", "Archivos/Python/Python.exe", "Archivos/NodeJS/node.exe"}

    ''' <summary>
    ''' Answers for the next dialogs, in order: a DialogResult for MsgBox_YesNo_Custom, the text to
    ''' type for InputBox_General_Custom, the line to choose for MenuAccionesSimples ("" cancels).
    ''' MsgBox_Custom is always accepted.
    ''' </summary>
    Public Shared ReadOnly Respuestas As New Queue(Of Object)
    ''' <summary>Every dialog shown, as "title: text"; for a menu, its choices joined by "|".</summary>
    Public Shared ReadOnly Dialogos As New List(Of String)

    Private Shared Contestador As Timer

    ''' <summary>A new empty app folder.</summary>
    Public Shared Function CarpetaNueva() As String
        Dim carpeta = Path.Combine(Path.GetTempPath(), "britenor-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(carpeta)
        Return carpeta
    End Function

    ''' <summary>An app folder where the first run is over: components in place, updates checked today.</summary>
    Public Shared Function CarpetaInstalada() As String
        Dim carpeta = CarpetaNueva()
        For Each componente In Componentes
            Escribir(carpeta, componente, "")
        Next
        Escribir(carpeta, "Archivos/Updater/FULL_INSTALLED", "")
        Escribir(carpeta, "Archivos/Opciones.PELLAREL", "AUTO_UPDATES_LASTCHECK=" & Date.Now.ToString("MM/dd/yyyy") & vbCrLf)
        Escribir(carpeta, "Archivos/Opciones_RESET.PELLAREL", "6")
        Return carpeta
    End Function

    Public Shared Sub Escribir(carpeta As String, ruta As String, contenido As String)
        Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(carpeta, ruta)))
        File.WriteAllText(Path.Combine(carpeta, ruta), contenido)
    End Sub

    ''' <summary>
    ''' Shows a new main window over the app folder and waits until it is idle.
    ''' </summary>
    Public Shared Function Arrancar(carpeta As String) As Inicio
        If Contestador Is Nothing Then
            Contestador = New Timer With {.Interval = 50}
            AddHandler Contestador.Tick, AddressOf Contestar
        End If
        Contestador.Start()
        Dialogos.Clear()
        ' A closed window's timers run on (the form does not dispose its components) and would act
        ' on this window's folder: its task file, its settings.
        If Global.BriteNor.My.MyProject.Forms.m_Inicio IsNot Nothing Then
            For Each reloj In CType(Campo(Global.BriteNor.My.MyProject.Forms.m_Inicio, "components"), ComponentModel.IContainer).Components.OfType(Of Timer)()
                reloj.Stop()
            Next
        End If
        Global.BriteNor.My.MyProject.Forms.Inicio = Nothing
        Inicio.url_trabajo_app = carpeta
        Dim ventana = Global.BriteNor.My.MyProject.Forms.Inicio
        ' Closing the window ends the process; a test closes it without that.
        GetType(Form).GetEvent("FormClosing").RemoveEventHandler(ventana, [Delegate].CreateDelegate(GetType(FormClosingEventHandler), ventana, "Inicio_FormClosing"))
        Try
            ventana.Show()
        Catch ex As ObjectDisposedException
            ' The start closed the program.
            Return ventana
        End Try
        ' The test runner's own first argument would be taken as a task to open.
        File.Delete(Path.Combine(carpeta, "Archivos/NEW_PELLAREL_TASK.PELLAREL"))
        EsperarLibre(ventana)
        Return ventana
    End Function

    Public Shared Sub Esperar(condicion As Func(Of Boolean), Optional segundos As Integer = 30)
        Dim limite = Date.Now.AddSeconds(segundos)
        While Not condicion() AndAlso Date.Now < limite
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        End While
        Assert.True(condicion(), "La condicion no se cumplio a tiempo")
    End Sub

    ''' <summary>Waits until no task runs and the status bar is hidden.</summary>
    Public Shared Sub EsperarLibre(ventana As Inicio)
        Esperar(Function() ventana.IsDisposed OrElse (Not CBool(Campo(ventana, "reproductor_esta_cargando")) AndAlso Not ventana.BW_Plugins.IsBusy AndAlso
                    Not ventana.BW_CargarCodigo_Lista.IsBusy AndAlso Not ventana.Descargador_HTML.IsBusy AndAlso Not ventana.toolstrip3.Visible))
        For i = 1 To 20
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        Next
    End Sub

    Public Shared Function Campo(objeto As Object, nombre As String) As Object
        Return objeto.GetType().GetField(nombre, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(objeto)
    End Function

    ''' <summary>The texts of the items in the viewer, top to bottom.</summary>
    Public Shared Function Items(ventana As Inicio) As String()
        Return ventana.VisorListasPublico.Controls.Cast(Of Control).Reverse().Select(Function(c) c.Text).ToArray()
    End Function

    Public Shared Function Item(ventana As Inicio, texto As String) As Control
        Return ventana.VisorListasPublico.Controls.Cast(Of Control).First(Function(c) c.Text = texto)
    End Function

    ''' <summary>A click on an item of the viewer, as the user makes it.</summary>
    Public Shared Sub Clic(ventana As Inicio, texto As String, Optional boton As MouseButtons = MouseButtons.Left)
        ventana.Item_Lista_Actual_MouseUp(Item(ventana, texto), New MouseEventArgs(boton, 1, 0, 0, 0))
    End Sub

    Private Shared Sub Contestar(sender As Object, e As EventArgs)
        For Each dialogo In Application.OpenForms.Cast(Of Form).ToList()
            If TypeOf dialogo Is MsgBox_Custom Then
                Dialogos.Add(dialogo.Text & ": " & CType(dialogo, MsgBox_Custom).Label1.Text)
                dialogo.DialogResult = DialogResult.OK
            ElseIf TypeOf dialogo Is MsgBox_YesNo_Custom Then
                Dialogos.Add(dialogo.Text & ": " & CType(dialogo, MsgBox_YesNo_Custom).Label1.Text)
                dialogo.DialogResult = If(Respuestas.Count > 0, Respuestas.Dequeue(), DialogResult.No)
            ElseIf TypeOf dialogo Is InputBox_General_Custom Then
                Dim entrada = CType(dialogo, InputBox_General_Custom)
                Dialogos.Add(dialogo.Text & ": " & entrada.Label1.Text)
                If Respuestas.Count > 0 Then entrada.TextBox1.Text = Respuestas.Dequeue()
                dialogo.DialogResult = If(entrada.TextBox1.Text = "", DialogResult.Cancel, DialogResult.OK)
            ElseIf TypeOf dialogo Is MenuAccionesSimples Then
                Dim menu = CType(dialogo, MenuAccionesSimples)
                Dialogos.Add(dialogo.Text & ": " & String.Join("|", menu.ListBox1.Items.Cast(Of String)))
                Dim opcion As String = If(Respuestas.Count > 0, Respuestas.Dequeue(), "")
                menu.ListBox1.SelectedItem = opcion
                dialogo.DialogResult = If(opcion = "", DialogResult.Cancel, DialogResult.OK)
            End If
        Next
    End Sub

End Class
