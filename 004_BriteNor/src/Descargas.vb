''' <summary>
''' The downloads window: one row a download process, keyed by its PID, with its name, its latest
''' state and the file it writes.
''' </summary>
Public Class Descargas

    ''' <summary>
    ''' Closing only hides the window, so its rows last as long as the program.
    ''' </summary>
    Private Sub Descargas_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Hide()
        End If
    End Sub

End Class
