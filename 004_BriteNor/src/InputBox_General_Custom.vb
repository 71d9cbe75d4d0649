''' <summary>
''' The program's input box: a title, a question and a text to edit.
''' </summary>
Public Class InputBox_General_Custom

    ''' <summary>
    ''' Returns the text typed, or "" when cancelled.
    ''' </summary>
    Public Shared Function AbrirInputBox(titulo As String, mensaje As String, valor As String, Optional owner As IWin32Window = Nothing) As String
        Dim ventana_origen = TryCast(owner, Control)
        If ventana_origen IsNot Nothing AndAlso ventana_origen.InvokeRequired Then
            Return ventana_origen.Invoke(New Func(Of String)(Function() AbrirInputBox(titulo, mensaje, valor, owner)))
        End If
        Using ventana As New InputBox_General_Custom
            ventana.Text = titulo
            ventana.Label1.Text = mensaje
            ventana.TextBox1.Text = valor
            If ventana.ShowDialog(owner) = DialogResult.OK Then Return ventana.TextBox1.Text
            Return ""
        End Using
    End Function

End Class
