''' <summary>
''' Runs the updater the way the update plugin leaves it: its exe in the app folder, started there.
''' </summary>
Public Class ActualizadorTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own random folder under
    ''' the temp path.
    ''' </summary>
    Private ReadOnly Carpeta As String = Path.Combine(Path.GetTempPath(), "updater-" & Guid.NewGuid().ToString("N"))

    Private Function Arrancar() As Integer
        Dim origen = AppDomain.CurrentDomain.BaseDirectory
        ' File.Copy does not create folders, so each test creates Carpeta before calling Arrancar.
        File.Copy(Path.Combine(origen, "MAIN_PELLAREL_UPDATE.exe"), Path.Combine(Carpeta, "MAIN_PELLAREL_UPDATE.exe"))
        Directory.CreateDirectory(Path.Combine(Carpeta, "Archivos/7zip"))
        File.Copy(Path.Combine(origen, "7za.exe"), Path.Combine(Carpeta, "Archivos/7zip/7za.exe"))
        ' The working directory is the temp folder, not Carpeta, so the updater has to find its
        ' files from its own location.
        Dim inicio As New ProcessStartInfo("mono", """" & Path.Combine(Carpeta, "MAIN_PELLAREL_UPDATE.exe") & """") With {.UseShellExecute = False, .WorkingDirectory = Path.GetTempPath()}
        Using proceso = Process.Start(inicio)
            Assert.True(proceso.WaitForExit(60000))
            Return proceso.ExitCode
        End Using
    End Function

    <Fact>
    Public Sub ConElZip_LoDescomprimeSobreLaCarpeta_LoBorra_YArrancaBriteNor()
        Directory.CreateDirectory(Path.Combine(Carpeta, "Archivos/Updater"))
        File.WriteAllText(Path.Combine(Carpeta, "Archivos.txt"), "viejo")
        Dim zip = Path.Combine(Carpeta, "Archivos/Updater/MAIN_PELLAREL_UPDATE.zip")
        Dim contenido = Path.Combine(Carpeta, "contenido")
        Directory.CreateDirectory(contenido)
        File.WriteAllText(Path.Combine(contenido, "Archivos.txt"), "nuevo")
        ' The new BriteNor.exe of the test leaves a mark in its working folder when started.
        File.WriteAllText(Path.Combine(contenido, "BriteNor.exe"), "#!/bin/sh" & vbLf & "touch arrancado" & vbLf)
        ' The shell marks BriteNor.exe executable, packs both files with 7za, and then deletes
        ' contenido, so only unpacking the zip can bring them into Carpeta.
        Dim empaquetar As New ProcessStartInfo("sh", "-c ""chmod +x BriteNor.exe && 7za a -bd '" & zip & "' Archivos.txt BriteNor.exe && rm -r ../contenido""") With {.UseShellExecute = False, .WorkingDirectory = contenido, .RedirectStandardOutput = True}
        Using proceso = Process.Start(empaquetar)
            proceso.StandardOutput.ReadToEnd()
            proceso.WaitForExit()
        End Using

        Assert.Equal(0, Arrancar())

        Assert.Equal("nuevo", File.ReadAllText(Path.Combine(Carpeta, "Archivos.txt")))
        Assert.False(File.Exists(zip))
        Dim limite = DateTime.Now.AddSeconds(20)
        ' BriteNor may still be starting when the updater exits, so the mark is polled for up to
        ' 20 seconds.
        While Not File.Exists(Path.Combine(Carpeta, "arrancado")) AndAlso DateTime.Now < limite
            Threading.Thread.Sleep(100)
        End While
        ' The mark lies in Carpeta, and the script writes it in its working folder, so BriteNor
        ' must be started from Carpeta.
        Assert.True(File.Exists(Path.Combine(Carpeta, "arrancado")))
    End Sub

    <Fact>
    Public Sub ConUnZipDañado_LoConservaParaOtroIntento()
        Directory.CreateDirectory(Path.Combine(Carpeta, "Archivos/Updater"))
        Dim zip = Path.Combine(Carpeta, "Archivos/Updater/MAIN_PELLAREL_UPDATE.zip")
        File.WriteAllText(zip, "no es un zip")
        ' BriteNor is started again all the same, so the test leaves one to start.
        File.WriteAllText(Path.Combine(Carpeta, "BriteNor.exe"), "#!/bin/sh" & vbLf & "touch arrancado" & vbLf)
        Process.Start("chmod", "+x '" & Path.Combine(Carpeta, "BriteNor.exe") & "'").WaitForExit()

        Assert.Equal(0, Arrancar())

        Assert.True(File.Exists(zip))
    End Sub

    <Fact>
    Public Sub SinElZip_NoCambiaNada_YTermina()
        Directory.CreateDirectory(Carpeta)
        File.WriteAllText(Path.Combine(Carpeta, "BriteNor.exe"), "#!/bin/sh" & vbLf & "touch arrancado" & vbLf)

        Assert.Equal(0, Arrancar())

        ' Without a zip, only the two files placed by the test remain. The ordinal sort fixes the
        ' order of the names for the comparison.
        Assert.Equal({"BriteNor.exe", "MAIN_PELLAREL_UPDATE.exe"}, Directory.GetFiles(Carpeta).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n, StringComparer.Ordinal))
        Assert.Equal({"7zip"}, Directory.GetDirectories(Path.Combine(Carpeta, "Archivos")).Select(AddressOf Path.GetFileName))
    End Sub

End Class
