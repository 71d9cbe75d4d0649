' Stand-in for PELLAREL_PLUGIN_UPDATER.exe, the plugin that asks the maker's update service for
' updates and components. No update is ever found. It reports no name (so it is listed as hidden)
' and, on BUSCAR_ACTUALIZACIONES://SAFE, marks the install complete when the components that the
' updater would fetch are in place in the app folder (its working folder).
Module Updater

    ReadOnly Componentes As String() = {"Archivos/MPV/mpv.exe", "Archivos/MPV/youtube-dl.exe", "Archivos/Python/Python.exe", "Archivos/NodeJS/node.exe"}

    Function Main(args As String()) As Integer
        If args.Contains("-ACTION=GET_CURRENT_PELLAREL_PLUGIN_NAME") Then
            Console.WriteLine("CURRENT_PELLAREL_PLUGIN_NAME://")
            Return 0
        End If
        Console.WriteLine("CURRENT_PELLAREL_PLUGIN_STATUS://Buscando actualizaciones")
        Dim respuesta As String = ""
        If args.Contains("-ACTION=BUSCAR_ACTUALIZACIONES://SAFE") Then respuesta = RevisarComponentes()
        Console.WriteLine("[CURRENT_PELLAREL_PLUGIN_RESPONSE]" & respuesta & "[/CURRENT_PELLAREL_PLUGIN_RESPONSE]")
        Return 0
    End Function

    Private Function RevisarComponentes() As String
        Dim faltantes = Componentes.Where(Function(c) Not File.Exists(c)).ToArray()
        If faltantes.Length > 0 Then Return "PELLAREL_MSGBOX://Faltan componentes: " & String.Join(", ", faltantes)
        Directory.CreateDirectory("Archivos/Updater")
        File.WriteAllText("Archivos/Updater/FULL_INSTALLED", "")
        Return "PELLAREL_MSGBOX://Componentes instalados. No hay actualizaciones disponibles."
    End Function

End Module
