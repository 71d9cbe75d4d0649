''' <summary>
''' Exposes a raw window handle as an IWin32Window; the handle is set once in the constructor and
''' never changes.
''' </summary>
Public Class WindowWrapper
    Implements System.Windows.Forms.IWin32Window

    Private _hwnd As IntPtr

    Sub New(ByVal handle As IntPtr)
        Me._hwnd = handle
    End Sub

    ReadOnly Property Handle() As IntPtr Implements System.Windows.Forms.IWin32Window.Handle
        Get
            Return Me._hwnd
        End Get
    End Property
End Class
