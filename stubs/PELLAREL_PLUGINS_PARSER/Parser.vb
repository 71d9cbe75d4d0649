' Stand-in for PELLAREL_PLUGINS_PARSER.exe, the helper BriteNor writes from its resources and runs
' as: -LOCATION="plugin" -ACTION="action". A .dll plugin is loaded and its PELLAREL_Plugin class
' asked; a .exe plugin is run with the same arguments and its lines are passed on.
Imports System.Reflection

Module Parser

    Function Main(args As String()) As Integer
        Dim ubicacion = Argumento(args, "-LOCATION=")
        Dim accion = Argumento(args, "-ACTION=")
        If ubicacion.ToLower.EndsWith(".exe") Then Return EjecutarPlugin(ubicacion, accion)

        Dim tipo = Assembly.LoadFrom(ubicacion).GetTypes().First(Function(t) t.Name = "PELLAREL_Plugin")
        Dim plugin = Activator.CreateInstance(tipo)
        If accion = "GET_CURRENT_PELLAREL_PLUGIN_NAME" Then
            Console.WriteLine("CURRENT_PELLAREL_PLUGIN_NAME://" & Miembro(plugin, "NOMBRE"))
        Else
            Console.WriteLine("CURRENT_PELLAREL_PLUGIN_STATUS://" & Miembro(plugin, "ESTADO"))
            ' The plugin class has no member that answers an action, so the answer is empty.
            Console.WriteLine("[CURRENT_PELLAREL_PLUGIN_RESPONSE][/CURRENT_PELLAREL_PLUGIN_RESPONSE]")
        End If
        Return 0
    End Function

    Private Function Argumento(args As String(), nombre As String) As String
        Dim valor = args.FirstOrDefault(Function(a) a.StartsWith(nombre))
        Return If(valor Is Nothing, "", valor.Substring(nombre.Length).Trim(""""c))
    End Function

    Private Function Miembro(plugin As Object, nombre As String) As String
        Dim campo = plugin.GetType().GetField(nombre)
        Return If(campo Is Nothing, "", Convert.ToString(campo.GetValue(plugin)))
    End Function

    Private Function EjecutarPlugin(ubicacion As String, accion As String) As Integer
        Dim inicio As New ProcessStartInfo(ubicacion, "-LOCATION=""" & ubicacion & """ -ACTION=""" & accion & """") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using proceso As New Process With {.StartInfo = inicio}
            AddHandler proceso.OutputDataReceived, Sub(s, e) If e.Data IsNot Nothing Then Console.WriteLine(e.Data)
            AddHandler proceso.ErrorDataReceived, Sub(s, e) If e.Data IsNot Nothing Then Console.Error.WriteLine(e.Data)
            proceso.Start()
            proceso.BeginOutputReadLine()
            proceso.BeginErrorReadLine()
            proceso.WaitForExit()
            Return proceso.ExitCode
        End Using
    End Function

End Module
