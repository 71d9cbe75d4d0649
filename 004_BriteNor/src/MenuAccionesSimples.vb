''' <summary>
''' The program's menu of actions: a title and one choice a line.
''' </summary>
Public Class MenuAccionesSimples

    ''' <summary>
    ''' Opciones holds one choice a line; valor, when it is one of them, starts selected. Returns
    ''' the chosen line, or "" when cancelled.
    ''' </summary>
    Public Shared Function AbrirInputBox(titulo As String, opciones As String, valor As String, Optional owner As IWin32Window = Nothing) As String
        Dim ventana_origen = TryCast(owner, Control)
        If ventana_origen IsNot Nothing AndAlso ventana_origen.InvokeRequired Then
            Return ventana_origen.Invoke(New Func(Of String)(Function() AbrirInputBox(titulo, opciones, valor, owner)))
        End If
        Using ventana As New MenuAccionesSimples
            ventana.Text = titulo
            For Each opcion In opciones.Split({vbCrLf, vbLf, vbCr}, StringSplitOptions.RemoveEmptyEntries)
                ventana.ListBox1.Items.Add(opcion)
            Next
            ventana.ListBox1.SelectedItem = valor
            If ventana.ListBox1.SelectedIndex < 0 AndAlso ventana.ListBox1.Items.Count > 0 Then ventana.ListBox1.SelectedIndex = 0
            If ventana.ShowDialog(owner) = DialogResult.OK AndAlso ventana.ListBox1.SelectedItem IsNot Nothing Then Return ventana.ListBox1.SelectedItem
            Return ""
        End Using
    End Function

    Private Sub ListBox1_DoubleClick(sender As Object, e As EventArgs) Handles ListBox1.DoubleClick
        If ListBox1.SelectedItem IsNot Nothing Then DialogResult = DialogResult.OK
    End Sub

End Class
