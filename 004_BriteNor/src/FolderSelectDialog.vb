''' <summary>
''' Asks for a folder under a title of the caller's choosing.
''' </summary>
Public Class FolderSelectDialog
    Implements IDisposable

    Private ReadOnly Dialogo As New FolderBrowserDialog

    Public Property Title As String
    Public Property FolderName As String

    Public Function ShowDialog(owner As IWin32Window) As DialogResult
        Dialogo.Description = Title
        Dialogo.SelectedPath = FolderName
        Dim resultado = Dialogo.ShowDialog(owner)
        If resultado = DialogResult.OK Then FolderName = Dialogo.SelectedPath
        Return resultado
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Dialogo.Dispose()
    End Sub

End Class
