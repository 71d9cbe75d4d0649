' Handles a repeat launch while the app is running: flags Inicio for restore if it is minimized,
' then writes a command-line argument to a UTF-8 file under Archivos, swallowing any exception.
Imports System.IO
Imports System.Text
Imports Microsoft.VisualBasic.ApplicationServices

Namespace My

    Partial Friend Class MyApplication

        Private Sub MyApplication_StartupNextInstance(sender As Object, e As StartupNextInstanceEventArgs) Handles Me.StartupNextInstance
            If My.Forms.Inicio.WindowState = FormWindowState.Minimized Then My.Forms.Inicio.NEW_INSTANCE_RESTORE_SENDED = True
            Try
                For Each v As String In e.CommandLine
                    ' The directory test gives the same answer on every pass, so either the first
                    ' argument is written or none is.
                    If Directory.GetCurrentDirectory() = Global.BriteNor.Inicio.url_trabajo_app Then
                        File.WriteAllText("Archivos/NEW_PELLAREL_TASK.PELLAREL", v, Encoding.UTF8)
                        Return
                    End If
                Next
            Catch ex As Exception
            End Try
        End Sub

    End Class
End Namespace
