''' <summary>
''' Runs a block-stacking arcade game on a 7-by-15 grid of Panel cubes, numbered Panel1 to Panel105
''' row by row from the bottom left. Load sizes the board from the window height and turns xcopy
''' into Panel1. Timer1 then adds one cube per tick until Panel105 exists and unlocks play. Timer2
''' sweeps a red block across the active row; Space, Enter or a left click on PictureBox11 calls
''' detener, which drops cubes that overhang the row below and then either starts a faster row or
''' ends the game through resetear. Most steps find cubes by parsing the number out of their Name
''' and assume Controls holds them in numbering order, while MAQUINA_BLOQUEADA admits only one stop
''' at a time.
''' </summary>
Public Class EasterEgg
    ''' <summary>
    ''' Row being played, counted from 1 at the bottom; 0 means no game is in progress, which Timer3
    ''' shows on PictureBox11.
    ''' </summary>
    Private fila = 0
    ''' <summary>
    ''' Number of the leftmost red cube of the moving block.
    ''' </summary>
    Private current = 0
    ''' <summary>
    ''' Sweep direction for Timer2: 0 moves right, with numbers rising, and 1 moves left.
    ''' </summary>
    Private retroceder = 0
    ''' <summary>
    ''' valmin and valmax bound the active row, which holds Panel(valmin+1) to Panel(valmax); for
    ''' example, fila 3 gives 14 and 21, so cubes 15 to 21.
    ''' </summary>
    Private valmin
    Private valmax
    ''' <summary>
    ''' Block width minus one, so 2 draws three red cubes; each overhanging cube takes one away, and
    ''' dropping below zero loses the game.
    ''' </summary>
    Private cubosrestantes = 2
    Private resolucion_original_x
    Private resolucion_original_y
    ''' <summary>
    ''' Milliseconds taken off Timer2.Interval on each new row; PictureBox8 and PictureBox9 keep it
    ''' between 1 and 5.
    ''' </summary>
    Private dificultad = 3
    ''' <summary>
    ''' Number of the cube Timer1 is about to create; it is incremented before use, so the first
    ''' tick makes Panel2.
    ''' </summary>
    Private cubosdibujados = 1


    ''' <summary>
    ''' Key that triggered the last stop and whether another press is accepted, so a held key's
    ''' auto-repeat cannot call detener again and again.
    ''' </summary>
    Private TECLA_ACCION_ACTUAL_CODIGO As Integer
    Private TECLA_ACCION_DISPONIBLE As Boolean = True
    ''' <summary>
    ''' True makes detener return at once; it starts True so no stop is taken before Timer1 has
    ''' built the grid.
    ''' </summary>
    Private MAQUINA_BLOQUEADA As Boolean = True

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        xcopy.Visible = True
        cubosdibujados += 1
        Label3.Text = "Generando cubos ..."

        Dim nuevopanel As New Panel

        ' Rows 11 (cubes 71 to 77) and 15 (cubes 99 to 105) get LightSeaGreen as marker rows, and
        ' every other cube copies xcopy's colour; Timer2_Tick and resetear repeat the same rule.
        If cubosdibujados > 70 Then
            If cubosdibujados < 78 Then
                nuevopanel.BackColor = Color.LightSeaGreen
            Else
                If cubosdibujados > 98 Then
                    nuevopanel.BackColor = Color.LightSeaGreen
                Else
                    nuevopanel.BackColor = xcopy.BackColor
                End If
            End If
        Else
            nuevopanel.BackColor = xcopy.BackColor
        End If

        nuevopanel.Size = xcopy.Size

        ' The upper bound is fixed when the loop starts, so the cube added inside it is not
        ' visited on this tick. Each Panel met overwrites the new cube's name and position and
        ' adds it again, so the values that stick come from the last Panel reached, and the new
        ' cube takes the next number.
        For i As Integer = 0 To Me.Controls.Count - 1 Step 1
            If Me.Controls(i).Name.Contains("Panel") Then
                nuevopanel.Name = "Panel" & Me.Controls(i).Name.Replace("Panel", "") + 1


                ' Seeing Panel105, which is 7 columns times 15 rows, ends construction and unlocks
                ' play.
                If Me.Controls(i).Name.Replace("Panel", "") = 105 Then
                    Timer1.Stop()
                    Label3.Text = "Listo para jugar"
                    base_cubos.SendToBack()
                    base_cubos.Visible = True
                    MAQUINA_BLOQUEADA = False
                Else
                    ' A number divisible by 7 ends a row, so the new cube goes one cube height
                    ' above the control six places earlier, which is that row's first cube; for
                    ' example, the new Panel8 sits above Panel1. i is stepped back and then
                    ' restored so the loop index is unchanged.
                    If Me.Controls(i).Name.Replace("Panel", "") Mod 7 = 0 Then
                        i = i - 6
                        nuevopanel.Location = New Point(Me.Controls(i).Location.X, Me.Controls(i).Location.Y - xcopy.Height - 1)
                        i = i + 6
                        Me.Controls.Add(nuevopanel)
                    Else
                        ' Otherwise the new cube goes one cube width plus a 1-pixel gap to the
                        ' right.
                        nuevopanel.Location = New Point(Me.Controls(i).Location.X + xcopy.Width + 1, Me.Controls(i).Location.Y)
                        Me.Controls.Add(nuevopanel)
                    End If
                End If
            End If
        Next
    End Sub

    Private Sub EasterEgg_Load(sender As Object, e As EventArgs) Handles Me.Load


        'CARGAR ORIGINALES CONTROLES
        resolucion_original_x = Me.ClientRectangle.Width
        resolucion_original_y = Me.ClientRectangle.Height

        ' The board is 15 cells tall, and each cube is a cell minus 2 pixels. For example, a
        ' client height of 900 gives cells of 60 and cubes of 58.
        Dim tamaño_celda = Me.ClientRectangle.Height / 15

        xcopy.Height = tamaño_celda - 2
        xcopy.Width = tamaño_celda - 2
        ' Centres the seven cubes and their gaps horizontally and puts the seed cube 8 pixels
        ' above the bottom edge; with a height of 900 it lands at Y 834.
        xcopy.Location = New Point((Me.ClientRectangle.Width - (xcopy.Width * 7 + 7)) / 2, (Me.ClientRectangle.Height) - xcopy.Height - 8)
        ' base_cubos frames the grid with a 1-pixel border. With 58-pixel cubes it measures 414 by
        ' 886, and its top is at 834 - 812 - 15 = 7, one pixel above the top row.
        base_cubos.Width = xcopy.Width * 7 + 8
        base_cubos.Height = xcopy.Height * 15 + 16

        base_cubos.Location = New Point(xcopy.Location.X - 1, xcopy.Location.Y - (xcopy.Height * 14) - 15)

        ' Both button panels are five cubes tall and as wide as the frame minus five cubes. They
        ' sit one cell to the left or right of the frame, bottom-aligned with it.
        Botonera_Dificultad.Size = New Point(base_cubos.ClientRectangle.Width - (xcopy.ClientRectangle.Width * 5), xcopy.ClientRectangle.Height * 5)
        Botonera_Acciones.Size = New Point(base_cubos.ClientRectangle.Width - (xcopy.ClientRectangle.Width * 5), xcopy.ClientRectangle.Height * 5)
        Botonera_Dificultad.Location = New Point(base_cubos.Location.X - Botonera_Dificultad.Width - tamaño_celda, base_cubos.Location.Y + base_cubos.Height - Botonera_Dificultad.Height)
        Botonera_Acciones.Location = New Point(base_cubos.Location.X + (xcopy.Width * 7) + 8 + tamaño_celda, base_cubos.Location.Y + base_cubos.Height - Botonera_Acciones.Height)


        ' The prize dispenser is a square whose side is half the horizontal distance from
        ' display_notificaciones to Botonera_Dificultad, bottom-aligned with the frame.
        Dispensador_Premios.Size = New Point((Botonera_Dificultad.Location.X - display_notificaciones.Location.X) / 2, (Botonera_Dificultad.Location.X - display_notificaciones.Location.X) / 2)
        Dispensador_Premios.Location = New Point(display_notificaciones.Location.X, base_cubos.Location.Y + base_cubos.Height - Dispensador_Premios.Height)


        ' Undocks the door so that mecanismo_puerta and detener can move it through Location.
        Puerta_Prizes.Dock = DockStyle.None


        ' Each button panel is split into top and bottom halves by a pair of picture boxes sized
        ' from that panel's client area.
        PictureBox8.Location = New Point(0, 0)
        PictureBox8.Size = New Point(Botonera_Acciones.ClientRectangle.Width, Botonera_Acciones.ClientRectangle.Height / 2)

        PictureBox9.Location = New Point(0, PictureBox8.ClientRectangle.Height)
        PictureBox9.Size = New Point(Botonera_Acciones.ClientRectangle.Width, Botonera_Acciones.ClientRectangle.Height / 2)

        PictureBox10.Location = New Point(0, 0)
        PictureBox10.Size = New Point(Botonera_Dificultad.ClientRectangle.Width, Botonera_Dificultad.ClientRectangle.Height / 2)

        PictureBox11.Location = New Point(0, PictureBox10.ClientRectangle.Height)
        PictureBox11.Size = New Point(Botonera_Dificultad.ClientRectangle.Width, Botonera_Dificultad.ClientRectangle.Height / 2)


        ' The status font scales with cube size, at half a cube width in points.
        Label3.Font = New Font("Segoe UI", xcopy.Width / 2)

        display_notificaciones.Size = New Point(base_cubos.ClientRectangle.Width - (xcopy.ClientRectangle.Width), xcopy.ClientRectangle.Height * 3)

        ' xcopy itself becomes cube Panel1, the seed Timer1 builds from, and it still serves as
        ' the size and colour template.
        xcopy.Name = "Panel1"
        Me.Controls.Add(xcopy)
        ' Timer1 finds each row's first cube six places back in Controls, so Panel1 must follow
        ' base_cubos there. .NET's Add moves a control already held to the end; Mono's does not.
        xcopy.SendToBack()

        ' Timer1 builds the grid, and Timer3 keeps PictureBox11's image in line with fila.
        Timer1.Start()
        Timer3.Start()
    End Sub

    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        ' Any error in a step, such as an index beyond Controls, is passed over and the tick
        ' continues.
        On Error Resume Next

        ' The block reverses at the ends of the row: at the row's first column, and at valmax -
        ' cubosrestantes, where its right end reaches the last column. For example, in row 1 with
        ' three cubes, current runs between 1 and 5, and at 5 it shows cubes 5 to 7.
        If current = valmin + 1 Then
            retroceder = 0
        End If

        If current = valmax - cubosrestantes Then
            retroceder = 1
        End If

        If retroceder = 0 Then

            current = current + 1

            ' Repaints the active row and every row above it to base colours, clearing the
            ' previous tick's block; rows below keep their red stack.
            For i As Integer = 0 To Me.Controls.Count - 1 Step 1
                If Me.Controls(i).Name.Contains("Panel") Then

                    If Me.Controls(i).Name.Replace("Panel", "") > valmin Then
                        If Me.Controls(i).Name.Replace("Panel", "") > 70 Then
                            If Me.Controls(i).Name.Replace("Panel", "") < 78 Then
                                Me.Controls(i).BackColor = Color.LightSeaGreen
                            Else
                                If Me.Controls(i).Name.Replace("Panel", "") > 98 Then
                                    Me.Controls(i).BackColor = Color.LightSeaGreen
                                Else
                                    Me.Controls(i).BackColor = Color.Black
                                End If
                            End If
                        Else
                            Me.Controls(i).BackColor = Color.Black
                        End If
                    End If
                End If
            Next

            ' Paints Panel current plus the controls cubosrestantes-1 and cubosrestantes places
            ' after it in Controls. With width 2 that is offsets 1 and 2 (three cubes), with width
            ' 1 offsets 0 and 1 (two cubes), and with width 0 the cube alone.
            For i As Integer = 0 To Me.Controls.Count - 1 Step 1
                If Me.Controls(i).Name = "Panel" & current Then
                    Me.Controls(i).BackColor = Color.Red
                    If cubosrestantes <> 0 Then
                        Me.Controls(i + cubosrestantes - 1).BackColor = Color.Red
                        Me.Controls(i + cubosrestantes).BackColor = Color.Red
                    End If
                End If
            Next

            ' Unlocks detener now that the row shows a block, releasing the lock that detener
            ' took.
            MAQUINA_BLOQUEADA = False
        Else
            ' The leftward sweep repeats the same repaint and draw with current one lower.
            current = current - 1

            For i As Integer = 0 To Me.Controls.Count - 1 Step 1
                If Me.Controls(i).Name.Contains("Panel") Then

                    If Me.Controls(i).Name.Replace("Panel", "") > valmin Then
                        If Me.Controls(i).Name.Replace("Panel", "") > 70 Then
                            If Me.Controls(i).Name.Replace("Panel", "") < 78 Then
                                Me.Controls(i).BackColor = Color.LightSeaGreen
                            Else
                                If Me.Controls(i).Name.Replace("Panel", "") > 98 Then
                                    Me.Controls(i).BackColor = Color.LightSeaGreen
                                Else
                                    Me.Controls(i).BackColor = Color.Black
                                End If
                            End If
                        Else
                            Me.Controls(i).BackColor = Color.Black
                        End If
                    End If
                End If
            Next


            For i As Integer = 0 To Me.Controls.Count - 1 Step 1
                If Me.Controls(i).Name = "Panel" & current Then
                    Me.Controls(i).BackColor = Color.Red
                    If cubosrestantes <> 0 Then
                        Me.Controls(i + cubosrestantes - 1).BackColor = Color.Red
                        Me.Controls(i + cubosrestantes).BackColor = Color.Red
                    End If
                End If
            Next
            MAQUINA_BLOQUEADA = False
        End If

    End Sub

    Private Function detener()
        ' Locked during grid construction, while an earlier stop is being processed, and until
        ' Timer2 has drawn the new row.
        If MAQUINA_BLOQUEADA = True Then
            Exit Function
        Else
            MAQUINA_BLOQUEADA = True
            ' Clears the prize picture and closes the door over it by moving the door back to
            ' PictureBox7's position.
            PictureBox7.Image = Nothing
            mecanismo_puerta.Stop()

            Puerta_Prizes.Location = New Point(PictureBox7.Location.X, PictureBox7.Location.Y)

            Label3.Text = "Partida en proceso"
            On Error Resume Next

            ' Row 1 has nothing beneath it, so the block is checked against the row below only
            ' from row 2 on. Timer2 is stopped first so the block holds still during the check.
            If fila > 1 Then
                Timer2.Stop()
                For i As Integer = 0 To Me.Controls.Count - 1 Step 1
                    If Me.Controls(i).Name.Contains("Panel") Then
                        If Me.Controls(i).Name.Replace("Panel", "") >= valmin Then
                            If Me.Controls(i).Name.Replace("Panel", "") < valmax + 1 Then
                                ' A red cube is kept only if the cube 7 numbers lower, directly
                                ' beneath it, is also red. Otherwise the cube flashes twice over
                                ' 400 ms, ends in its base colour and costs one from
                                ' cubosrestantes.
                                If Me.Controls(i).BackColor = Color.Red Then
                                    For jj = 0 To Me.Controls.Count - 1 Step 1
                                        If Me.Controls(jj).Name = "Panel" & Me.Controls(i).Name.Replace("Panel", "") - 7 Then
                                            If Me.Controls(jj).BackColor = Color.Red Then

                                            Else
                                                If Me.Controls(i).Name.Replace("Panel", "") > 70 Then
                                                    If Me.Controls(i).Name.Replace("Panel", "") < 78 Then
                                                        MAQUINA_BLOQUEADA = True
                                                        Me.Controls(i).BackColor = Color.LightSeaGreen
                                                        ' DoEvents lets each colour change paint before the
                                                        ' blocking Sleep.
                                                        Application.DoEvents()
                                                        Threading.Thread.Sleep(100)
                                                        Me.Controls(i).BackColor = Color.Red
                                                        Application.DoEvents()
                                                        Threading.Thread.Sleep(100)
                                                        Me.Controls(i).BackColor = Color.LightSeaGreen
                                                        Application.DoEvents()
                                                        Threading.Thread.Sleep(100)
                                                        Me.Controls(i).BackColor = Color.Red
                                                        Application.DoEvents()
                                                        Threading.Thread.Sleep(100)
                                                        Me.Controls(i).BackColor = Color.LightSeaGreen
                                                        cubosrestantes = cubosrestantes - 1
                                                    Else
                                                        MAQUINA_BLOQUEADA = True
                                                        Me.Controls(i).BackColor = Color.Black
                                                        Application.DoEvents()
                                                        Threading.Thread.Sleep(100)
                                                        Me.Controls(i).BackColor = Color.Red
                                                        Application.DoEvents()
                                                        Threading.Thread.Sleep(100)
                                                        Me.Controls(i).BackColor = Color.Black
                                                        Application.DoEvents()
                                                        Threading.Thread.Sleep(100)
                                                        Me.Controls(i).BackColor = Color.Red
                                                        Application.DoEvents()
                                                        Threading.Thread.Sleep(100)
                                                        Me.Controls(i).BackColor = Color.Black

                                                        cubosrestantes = cubosrestantes - 1
                                                    End If
                                                Else
                                                    MAQUINA_BLOQUEADA = True
                                                    Me.Controls(i).BackColor = Color.Black
                                                    Application.DoEvents()
                                                    Threading.Thread.Sleep(100)
                                                    Me.Controls(i).BackColor = Color.Red
                                                    Application.DoEvents()
                                                    Threading.Thread.Sleep(100)
                                                    Me.Controls(i).BackColor = Color.Black
                                                    Application.DoEvents()
                                                    Threading.Thread.Sleep(100)
                                                    Me.Controls(i).BackColor = Color.Red
                                                    Application.DoEvents()
                                                    Threading.Thread.Sleep(100)
                                                    Me.Controls(i).BackColor = Color.Black

                                                    cubosrestantes = cubosrestantes - 1
                                                End If
                                            End If
                                        End If
                                    Next

                                End If
                            End If
                        End If
                    End If
                Next

            End If


            ' Below zero means the whole block missed. Losing on a row above 11 means row 11, the
            ' lower marker row, was completed, which wins a random Minor prize image that
            ' mecanismo_puerta uncovers by opening the door.
            If cubosrestantes < 0 Then
                If fila > 11 Then
                    Label3.Text = "Ganaste Minor Prize"
                    Dim generador As New Random
                    PictureBox7.Image = CType(Premios_Minor.Controls.Item(generador.Next(0, Premios_Minor.Controls.Count)), PictureBox).Image
                    mecanismo_puerta.Start()
                Else
                    Label3.Text = "Partida perdida"
                End If
                resetear()
            Else
                ' Moves to the next row; for example, fila 4 gives valmin 21 and valmax 28. The
                ' block starts at a random leftmost cube from 22 to 26, since Random.Next excludes
                ' its upper bound, and the sweep gets faster by dificultad milliseconds.
                fila = fila + 1

                valmax = 7 * fila
                valmin = 7 * (fila - 1)

                Dim generador As New Random
                current = generador.Next(valmin + 1, valmax - 1)
                Timer2.Interval = Timer2.Interval - dificultad
                retroceder = 0
                Timer2.Start()
            End If


            ' fila reaches 16 only after row 15 was stacked, because a loss resets it to 0 before
            ' this check; a one-second pause comes before the Major prize.
            If fila = 16 Then
                System.Threading.Thread.Sleep(1000)
                Label3.Text = "Ganaste Major Prize"
                Dim generador As New Random
                PictureBox7.Image = CType(Premios_Major.Controls.Item(generador.Next(0, Premios_Major.Controls.Count)), PictureBox).Image
                mecanismo_puerta.Start()

                resetear()
            End If

        End If
    End Function

    Private Function resetear()


        ' Repaints every cube to its base colour using the same marker-row rule as Timer1.
        For i As Integer = 0 To Me.Controls.Count - 1 Step 1
            If Me.Controls(i).Name.Contains("Panel") Then

                If Me.Controls(i).Name.Replace("Panel", "") > 70 Then
                    If Me.Controls(i).Name.Replace("Panel", "") < 78 Then
                        Me.Controls(i).BackColor = Color.LightSeaGreen
                    Else
                        If Me.Controls(i).Name.Replace("Panel", "") > 98 Then
                            Me.Controls(i).BackColor = Color.LightSeaGreen
                        Else
                            Me.Controls(i).BackColor = Color.Black
                        End If
                    End If
                Else
                    Me.Controls(i).BackColor = Color.Black
                End If
            End If
        Next

        ' Ends at 95 ms. Even at dificultad 5, the sixteen row advances of a full game take it
        ' down only to 15 ms.
        Timer2.Interval = 100
        cubosrestantes = 2
        ' fila 0 gives valmin -7 and valmax 0, which puts the block below the grid; because
        ' cubosrestantes is back to 2, the next detener starts row 1.
        fila = 0
        valmax = 7 * fila
        valmin = 7 * (fila - 1)
        current = valmin
        Timer2.Interval = Timer2.Interval - 5
        retroceder = 0
        ' Unlocks so the next stop starts a new game.
        MAQUINA_BLOQUEADA = False
    End Function

    Private Sub PictureBox3_Click(sender As Object, e As EventArgs) Handles PictureBox3.Click
        Me.WindowState = FormWindowState.Minimized
    End Sub

    Private Sub PictureBox2_Click(sender As Object, e As EventArgs) Handles PictureBox2.Click
        Me.Close()
    End Sub

    Private Sub Timer3_Tick(sender As Object, e As EventArgs) Handles Timer3.Tick
        ' InitialImage and ErrorImage serve as two image slots, one for idle and one for a game in
        ' progress.
        If fila = 0 Then
            PictureBox11.Image = PictureBox11.InitialImage
        Else
            PictureBox11.Image = PictureBox11.ErrorImage
        End If
    End Sub

    Private Sub PictureBox10_Click(sender As Object, e As EventArgs) Handles PictureBox10.Click
        resetear()
        Label3.Text = "Reseteo exitoso"

    End Sub

    Private Sub PictureBox8_Click(sender As Object, e As EventArgs) Handles PictureBox8.Click
        ' Raises the per-row speed-up, capped at 5; PictureBox9 lowers it down to 1.
        If dificultad < 5 Then
            dificultad = dificultad + 1
            Label3.Text = "Dificultad actual: " & dificultad
        End If
    End Sub

    Private Sub PictureBox9_Click(sender As Object, e As EventArgs) Handles PictureBox9.Click
        If dificultad > 1 Then
            dificultad = dificultad - 1
            Label3.Text = "Dificultad actual: " & dificultad
        End If
    End Sub

    Private Sub mecanismo_puerta_Tick(sender As Object, e As EventArgs) Handles mecanismo_puerta.Tick
        ' Slides the door up 1 pixel per tick until its top is the door height minus 20 above
        ' PictureBox7's top, leaving 20 pixels of overlap; Refresh redraws the prize under it.
        If Puerta_Prizes.Location.Y > PictureBox7.Location.Y - Puerta_Prizes.Height + 20 Then
            Puerta_Prizes.Location = New Point(Puerta_Prizes.Location.X, Puerta_Prizes.Location.Y - 1)
            PictureBox7.Refresh()
        Else
            mecanismo_puerta.Stop()
        End If
    End Sub

    Private Sub PictureBox11_MouseDown(sender As Object, e As MouseEventArgs) Handles PictureBox11.MouseDown
        If e.Button = MouseButtons.Left Then
            detener()
        Else

        End If
    End Sub

    Private Sub EasterEgg_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        ' Re-arms the action key only when the key released is the one that triggered the stop.
        If e.KeyCode = TECLA_ACCION_ACTUAL_CODIGO Then
            TECLA_ACCION_DISPONIBLE = True
        Else

        End If
    End Sub

    Private Sub EasterEgg_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Space and Enter both stop the block, with one call per press, because
        ' TECLA_ACCION_DISPONIBLE stays False until that key's KeyUp.
        If TECLA_ACCION_DISPONIBLE = True Then
            If e.KeyCode = Keys.Space Then
                TECLA_ACCION_ACTUAL_CODIGO = e.KeyCode
                TECLA_ACCION_DISPONIBLE = False
                detener()
            End If

            If e.KeyCode = Keys.Enter Then
                TECLA_ACCION_ACTUAL_CODIGO = e.KeyCode
                TECLA_ACCION_DISPONIBLE = False
                detener()
            End If
        End If
    End Sub

    Private Sub EasterEgg_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        MyBase.Dispose()
    End Sub

    Private Sub EasterEgg_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Uses PictureBox18's image as the form background once the form is shown.
        BackgroundImage = PictureBox18.Image
        PerformLayout()
    End Sub
End Class
