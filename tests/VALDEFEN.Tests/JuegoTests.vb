Imports System.Reflection

Public Class JuegoTests

    Private Shared Function Campo(juego As EasterEgg, nombre As String) As Object
        ' Reads a private instance field by name through reflection.
        Return GetType(EasterEgg).GetField(nombre, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(juego)
    End Function

    Private Shared Sub Esperar(condicion As Func(Of Boolean))
        Dim limite = DateTime.Now.AddSeconds(30)
        ' DoEvents keeps the form's messages and timers running while polling. The final assertion
        ' makes a 30-second timeout fail the test.
        While Not condicion() AndAlso DateTime.Now < limite
            Application.DoEvents()
            Threading.Thread.Sleep(2)
        End While
        Assert.True(condicion())
    End Sub

    Private Shared Sub Pulsar(juego As EasterEgg, tecla As Keys)
        Dim args = New KeyEventArgs(tecla)
        ' The same KeyEventArgs goes to key down and then key up, as a full key press.
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(juego, {args})
        GetType(Control).GetMethod("OnKeyUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(juego, {args})
    End Sub

    Private Shared Sub Clic(control As Control)
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(control, {EventArgs.Empty})
    End Sub

    Private Shared Function Cubo(juego As EasterEgg, numero As Integer) As Control
        ' Cubes are child controls named Panel1 to Panel105, numbered across each row of seven.
        Return juego.Controls("Panel" & numero)
    End Function

    <Fact>
    Public Sub UnaPartida_ConstruyeLaRejilla_SubeDeFila_CambiaDificultad_YReinicia()
        Using juego As New EasterEgg()
            juego.Show()
            Esperar(Function() juego.Label3.Text = "Listo para jugar")
            ' 105 cubes, seven a row, each row straight above the one before.
            Assert.NotNull(Cubo(juego, 105))
            Assert.Equal(Cubo(juego, 1).Left, Cubo(juego, 8).Left)
            ' Cube 8 starts row 2, whose Top is one cube Height plus one pixel above row 1.
            Assert.Equal(Cubo(juego, 1).Top - Cubo(juego, 1).Height - 1, Cubo(juego, 8).Top)
            ' Cube 99 starts the fifteenth row, since (99 − 1) mod 7 = 0, so it lines up with cube
            ' 1.
            Assert.Equal(Cubo(juego, 99).Left, Cubo(juego, 1).Left)

            Pulsar(juego, Keys.Space)
            Assert.Equal(1, Campo(juego, "fila"))
            Esperar(Function() Not CBool(Campo(juego, "MAQUINA_BLOQUEADA")))
            ' The moving run lights three cubes of row 1.
            Assert.Equal(3, Enumerable.Range(1, 7).Count(Function(n) Cubo(juego, n).BackColor = Drawing.Color.Red))
            ' Enter locks the current row and moves play to the next one.
            Pulsar(juego, Keys.Enter)
            Assert.Equal(2, Campo(juego, "fila"))
            Assert.Equal("Partida en proceso", juego.Label3.Text)

            For i = 1 To 4
                Clic(juego.PictureBox8)
            Next
            Assert.Equal(5, Campo(juego, "dificultad"))
            ' Six clicks from difficulty 5 would give −1 without a floor, so the result of 1 shows
            ' the lower bound holds.
            For i = 1 To 6
                Clic(juego.PictureBox9)
            Next
            Assert.Equal(1, Campo(juego, "dificultad"))
            Assert.Equal("Dificultad actual: 1", juego.Label3.Text)

            ' The reset clears every red cube, sets the row back to 0 and sets the remaining cubes
            ' to 2.
            Clic(juego.PictureBox10)
            Assert.Equal("Reseteo exitoso", juego.Label3.Text)
            Assert.Equal(0, Campo(juego, "fila"))
            Assert.Equal(2, Campo(juego, "cubosrestantes"))
            Assert.DoesNotContain(Enumerable.Range(1, 105), Function(n) Cubo(juego, n).BackColor = Drawing.Color.Red)
        End Using
    End Sub

End Class
