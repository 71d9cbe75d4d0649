' Stand-in for 7-Zip's 7za.exe, which the updater and BriteNor run from Archivos/7zip/.
' It hands its arguments on to Debian's 7za (p7zip-full) and returns its exit code.
Module SevenZip

    Function Main(args As String()) As Integer
        Dim argumentos = String.Join(" ", args.Select(Function(a) If(a.Contains(" ") OrElse a = "", """" & a & """", a)))
        Dim proceso = Process.Start(New ProcessStartInfo("7za", argumentos) With {.UseShellExecute = False})
        proceso.WaitForExit()
        Return proceso.ExitCode
    End Function

End Module
