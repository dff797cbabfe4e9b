Imports System.Windows.Forms

Namespace Models
    ''' <summary>
    ''' Wraps a native window handle so it can be passed where a window owner is expected.
    ''' </summary>
    Public Class WindowWrapper
        Implements IWin32Window

        Public Sub New(handle As IntPtr)
            Me.Handle = handle
        End Sub

        Public ReadOnly Property Handle As IntPtr Implements IWin32Window.Handle
    End Class
End Namespace
