Imports System.IO

Public Class Form1

    'DESCRIPCIÓN: Este programa actualiza el ejecutable principal de BriteNor
    'NOTAS:  El archivo llamado "MAIN_PELLAREL_UPDATE.zip" debe estar siempre dentro de una carpeta llamada \\Archivos\Updater

    Dim ProcesoEjecutado As New Process

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        'ESTO SE NECESITA PONER PARA QUE TODO FUNCIONE EN TASK SCHEDULER:
        Dim path As String = System.IO.Path.GetDirectoryName(Windows.Forms.Application.ExecutablePath)
        ' Every relative path below resolves against the executable's folder, so this must run
        ' first, since a scheduled task may start elsewhere.
        System.IO.Directory.SetCurrentDirectory(path)

        If File.Exists("Archivos/Updater/MAIN_PELLAREL_UPDATE.zip") And File.Exists("Archivos/7zip/7za.exe") Then
            Dim name_PELLAREL As String = "BriteNor"
            ' A running executable is locked on Windows, so the application is killed and awaited
            ' before its files are overwritten.
            Finalizar_EXE_Especifico(name_PELLAREL, True) 'Finaliza cualquier EXE que coincida con el nombre especificado
            'ESTE SCRIPT ESTA DESTINO PARA SOBREESCRIBIR LOS ARCHIVOS QUE SE ENCUENTRAN DENTRO DE LA CARPETA,
            Dim ARCHIVO_ZIP As String = """" + Directory.GetCurrentDirectory() + "/Archivos/Updater/MAIN_PELLAREL_UPDATE.zip" + """"
            Dim DESTINO As String = """" + Directory.GetCurrentDirectory() + """"
            ' -y answers every overwrite prompt, since the hidden window has no one to answer it;
            ' -o takes the path with no space after it.
            EjecutarYEsperar("Archivos/7zip/7za.exe", "-y x " + ARCHIVO_ZIP + " -o" + DESTINO)
            'ELIMINAR UPDATER ZIPPEADO DESPUES DE HACER SU TRABAJO; si 7za falla se conserva para otro intento
            If ProcesoEjecutado.ExitCode = 0 Then File.Delete("Archivos/Updater/MAIN_PELLAREL_UPDATE.zip")
            'VOLVER A ABRIR MAIN_PELLAREL CUANDO EL UPDATER TERMINE
            Process.Start("BriteNor.exe")
        End If
        ' Runs whether or not an update was found; the form is never visible.
        Application.Exit()
    End Sub

    Public Function BorrarSiExiste(ByVal RutaOrigen As String)
        If File.Exists(RutaOrigen) Then File.Delete(RutaOrigen)
    End Function

    Public Function Finalizar_EXE_Especifico(ByVal Proceso_SIN_EXTENCION As String, ByVal Esperar As Boolean)
        For Each p As Process In Process.GetProcesses
            ' ProcessName carries no ".exe" and the match is exact and case-sensitive.
            If p.ProcessName = Proceso_SIN_EXTENCION Then
                p.Kill()
                If Esperar = True Then
                    p.WaitForExit()
                End If
            End If
        Next
    End Function

    Public Function Finalizar_Todos_Los_EXE(ByVal ruta As String)
        Dim FOLDERS As New DirectoryInfo(ruta)
        If FOLDERS.Exists Then
            For Each file As System.IO.FileInfo In FOLDERS.GetFiles("*", SearchOption.AllDirectories).Where(Function(files)
                                                                                                                 Return files.Extension.ToLower = ".exe"
                                                                                                             End Function)
                Dim PROGRAME_NAME As String = Process.GetCurrentProcess.ProcessName
                ' Skips this updater's own executable so it does not kill itself.
                If Not file.Name.ToLower.Contains(PROGRAME_NAME.ToLower) Then
                    For Each p As Process In Process.GetProcesses
                        If p.ProcessName = file.Name.Remove(file.Name.LastIndexOf(".")) Then
                            p.Kill()
                            p.WaitForExit()
                        End If
                    Next
                End If
            Next
        Else
            Throw New IO.DirectoryNotFoundException("El directorio donde necesitamos descomprimir no existe")
        End If
    End Function

    Public Function EjecutarYEsperar(ByVal Ruta As String, ByVal Argumentos As String)
        ProcesoEjecutado.StartInfo.FileName = Ruta 'Archivo que intentaremos lanzar
        ProcesoEjecutado.StartInfo.Arguments = Argumentos 'Argumentos que le pasamos al archivo
        ProcesoEjecutado.StartInfo.WindowStyle = ProcessWindowStyle.Hidden 'Le ocultamos la ventana al proceso
        ProcesoEjecutado.Start() 'Iniciamos el proceso
        ProcesoEjecutado.WaitForExit() 'esperamos a que termine el proceso
    End Function


End Class
