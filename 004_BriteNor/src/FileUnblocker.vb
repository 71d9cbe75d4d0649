Imports System.Runtime.InteropServices

''' <summary>
''' Lets a program written or downloaded by BriteNor run. Windows keeps a downloaded file from
''' running through a mark that is dropped here; other systems through a missing run permission,
''' which is given here.
''' </summary>
Public Class FileUnblocker

    <DllImport("kernel32", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Private Shared Function DeleteFile(name As String) As Boolean
    End Function

    <DllImport("libc", SetLastError:=True)>
    Private Shared Function chmod(path As String, mode As Integer) As Integer
    End Function

    Public Shared Function UnblockFile(fileName As String) As Boolean
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then Return DeleteFile(fileName & ":Zone.Identifier")
        Return chmod(fileName, &O755) = 0
    End Function

End Class
