' Stand-in for MPV (Archivos/MPV/mpv.exe), the player BriteNor hands a stream to. It plays nothing:
' it shows a window titled by --title with the address it was given (and the subtitle file that
' --sub-file names), until the window is closed or the process is killed.
Module Mpv

    Sub Main(args As String())
        Dim titulo = "mpv", direccion = "", subtitulo = ""
        For Each argumento In args
            If argumento.StartsWith("--title=") Then
                titulo = argumento.Substring("--title=".Length)
            ElseIf argumento.StartsWith("--sub-file=") Then
                subtitulo = argumento.Substring("--sub-file=".Length)
            ElseIf Not argumento.StartsWith("-") AndAlso direccion = "" Then
                direccion = argumento
            End If
        Next
        Dim ventana As New Form With {.Text = titulo, .ClientSize = New Size(640, 360), .BackColor = Color.Black, .StartPosition = FormStartPosition.CenterScreen}
        ventana.Controls.Add(New Label With {.Dock = DockStyle.Fill, .ForeColor = Color.White, .TextAlign = ContentAlignment.MiddleCenter,
                                             .Text = direccion & If(subtitulo = "", "", vbLf & subtitulo)})
        Application.Run(ventana)
    End Sub

End Module
