Imports System.ComponentModel
Imports System.Threading

''' <summary>
''' A BackgroundWorker whose running DoWork can be stopped at once, not only asked to stop.
''' </summary>
Public Class ExtendedBackgroundWorker
    Inherits BackgroundWorker

    Private HiloTrabajo As Thread

    Protected Overrides Sub OnDoWork(e As DoWorkEventArgs)
        HiloTrabajo = Thread.CurrentThread
        Try
            MyBase.OnDoWork(e)
        Catch ex As ThreadAbortException
            ' The abort ends here, so the worker still reports its completion and is free again.
            Thread.ResetAbort()
            e.Cancel = True
        Finally
            HiloTrabajo = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Aborts the running DoWork and lets its completion through, after which IsBusy is False.
    ''' </summary>
    Public Sub CancelImmediately()
        Dim hilo = HiloTrabajo
        If hilo Is Nothing OrElse hilo Is Thread.CurrentThread Then Exit Sub
        hilo.Abort()
        hilo.Join(5000)
        ' The completion is posted to the interface thread; a caller on that thread lets it
        ' through here, others see IsBusy turn False once it has run.
        If Not TypeOf SynchronizationContext.Current Is WindowsFormsSynchronizationContext Then Exit Sub
        Dim limite = Date.Now.AddSeconds(5)
        While IsBusy AndAlso Date.Now < limite
            Application.DoEvents()
            Thread.Sleep(1)
        End While
    End Sub

End Class
