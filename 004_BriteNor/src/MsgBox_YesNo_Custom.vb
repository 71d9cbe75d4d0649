''' <summary>
''' The program's question box: a title, a question and the answers "Sí" and "No".
''' </summary>
Public Class MsgBox_YesNo_Custom

    ''' <summary>
    ''' Returns DialogResult.Yes or DialogResult.No; closing the window answers No.
    ''' </summary>
    Public Shared Function AbrirMsgBox(titulo As String, mensaje As String, Optional owner As IWin32Window = Nothing) As DialogResult
        Dim ventana_origen = TryCast(owner, Control)
        If ventana_origen IsNot Nothing AndAlso ventana_origen.InvokeRequired Then
            Return ventana_origen.Invoke(New Func(Of DialogResult)(Function() AbrirMsgBox(titulo, mensaje, owner)))
        End If
        Using ventana As New MsgBox_YesNo_Custom
            ventana.Text = titulo
            ventana.Label1.Text = mensaje
            Return If(ventana.ShowDialog(owner) = DialogResult.Yes, DialogResult.Yes, DialogResult.No)
        End Using
    End Function

End Class
