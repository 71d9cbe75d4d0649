Imports System.Net

''' <summary>
''' A WebClient whose requests give up after one fixed time.
''' </summary>
Public Class FIXEDTIMEOUT_WEBCLIENT
    Inherits WebClient

    Public Const TIMEOUT_MS As Integer = 15000

    Protected Overrides Function GetWebRequest(address As Uri) As WebRequest
        Dim peticion = MyBase.GetWebRequest(address)
        peticion.Timeout = TIMEOUT_MS
        Return peticion
    End Function

End Class
