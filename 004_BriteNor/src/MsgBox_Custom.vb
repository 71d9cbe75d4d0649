''' <summary>
''' The program's message box: a title, a message and an "Aceptar" button.
''' </summary>
Public Class MsgBox_Custom

    ''' <summary>
    ''' Shows the message modally over the owner, on the owner's thread when called from a worker.
    ''' </summary>
    Public Shared Function AbrirMsgBox(titulo As String, mensaje As String, Optional owner As IWin32Window = Nothing) As DialogResult
        Dim ventana_origen = TryCast(owner, Control)
        If ventana_origen IsNot Nothing AndAlso ventana_origen.InvokeRequired Then
            Return ventana_origen.Invoke(New Func(Of DialogResult)(Function() AbrirMsgBox(titulo, mensaje, owner)))
        End If
        Using ventana As New MsgBox_Custom
            ventana.Text = titulo
            ventana.Label1.Text = mensaje
            ' A longer message, such as a guide, makes the box taller, up to the screen's height.
            Dim alto = TextRenderer.MeasureText(mensaje, ventana.Label1.Font, New Size(ventana.Label1.Width - 20, 0), TextFormatFlags.WordBreak).Height + 20
            If alto > ventana.Label1.Height Then ventana.Height = Math.Min(ventana.Height + alto - ventana.Label1.Height, Screen.PrimaryScreen.WorkingArea.Height)
            Return ventana.ShowDialog(owner)
        End Using
    End Function

End Class
