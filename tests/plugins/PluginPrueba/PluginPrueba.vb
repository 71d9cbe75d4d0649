' A plugin of the tests' own, run by the plugin runner as -LOCATION="plugin" -ACTION="action". It
' notes each action in acciones_prueba.txt (the app folder) and answers through the protocol.
Module PluginPrueba

    Function Main(args As String()) As Integer
        ' Takes the first argument beginning with -ACTION=, drops that prefix and any surrounding
        ' quotes, so -ACTION="MENSAJE" gives MENSAJE; First throws if no such argument exists.
        Dim accion = args.First(Function(a) a.StartsWith("-ACTION=")).Substring("-ACTION=".Length).Trim(""""c)
        ' The name query is answered before logging, so it never appears in acciones_prueba.txt.
        If accion = "GET_CURRENT_PELLAREL_PLUGIN_NAME" Then
            Console.WriteLine("CURRENT_PELLAREL_PLUGIN_NAME://Lista de prueba")
            Return 0
        End If
        File.AppendAllText("acciones_prueba.txt", accion & vbLf)
        Console.WriteLine("CURRENT_PELLAREL_PLUGIN_STATUS://Buscando canales")
        If accion = "ESPERAR" Or accion = "SALIR" Then
            ' Until the runner stops reading (writing then fails), or 30 seconds.
            If accion = "SALIR" Then Console.WriteLine("CURRENT_PELLAREL_PLUGIN_ASYNC_EXIT_REQUESTED")
            ' 150 passes of 200 ms each make the 30-second limit.
            For i = 1 To 150
                Threading.Thread.Sleep(200)
                Console.WriteLine("CURRENT_PELLAREL_PLUGIN_STATUS://Buscando canales")
            Next
            Return 0
        End If
        Console.WriteLine("[CURRENT_PELLAREL_PLUGIN_RESPONSE]" & Respuesta(accion) & "[/CURRENT_PELLAREL_PLUGIN_RESPONSE]")
        Return 0
    End Function

    Private Function Respuesta(accion As String) As String
        If accion = "MENSAJE" Then Return "PELLAREL_MSGBOX://Hola desde el plugin"
        If accion.StartsWith("CANAL://") Then Return "http://127.0.0.1:9/" & accion.Substring(8) & "[CONTEXTUAL Ver ficha]PELLAREL_MSGBOX://Ficha de " & accion.Substring(8) & "[/CONTEXTUAL]"
        If accion.StartsWith("EPG://") Then
            Dim ahora = Date.UtcNow
            ' The programme runs from one day before to one day after now (UTC), so it always
            ' covers the present moment.
            Return "<tv><programme start=""" & ahora.AddDays(-1).ToString("yyyyMMddHHmmss") & " +0000"" stop=""" & ahora.AddDays(1).ToString("yyyyMMddHHmmss") &
                " +0000"" channel=""" & accion.Substring(6) & """><title>Noticiero</title><desc>Todo el dia</desc></programme></tv>"
        End If
        Return "#EXTM3U url-tvg=""PELLAREL_PLUGIN_PRUEBA://EPG://""" & vbLf &
            "#EXTINF:-1 tvg-id=""uno"",Canal Uno" & vbLf & "PELLAREL_PLUGIN_PRUEBA://CANAL://uno" & vbLf &
            "#EXTINF:-1 group-title=""Deportes"",Canal Dos" & vbLf & "PELLAREL_PLUGIN_PRUEBA://CANAL://dos" & vbLf &
            "#EXTINF:-1,Aviso" & vbLf & "PELLAREL_PLUGIN_PRUEBA://MENSAJE"
    End Function

End Module
