' Stand-in for PELLAREL_CONSOLE_KILLER.exe, the helper BriteNor writes from its resources to stop a
' console process cleanly: -PID=n sends that process an interrupt (SIGINT), as Ctrl+C would.
Module Killer

    Function Main(args As String()) As Integer
        Dim pid = args.Where(Function(a) a.StartsWith("-PID=")).Select(Function(a) a.Substring(5)).FirstOrDefault()
        If pid Is Nothing Then Return 1
        Using kill = Process.Start(New ProcessStartInfo("kill", "-INT " & pid) With {.UseShellExecute = False})
            kill.WaitForExit()
            Return kill.ExitCode
        End Using
    End Function

End Module
