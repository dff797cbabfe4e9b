' Stand-in for WPF's WindowsFormsIntegration, which Mono lacks: the two hosts the program names, so that
' classes holding them load. Hosting one kind of control in the other can't be done here.
Namespace System.Windows.Forms.Integration
	Public Class ElementHost
		Inherits System.Windows.Forms.ContainerControl

		Public Property Child As UIElement

		''' <summary>Lets a modeless window take keyboard input in a Windows Forms program; there is no window here.</summary>
		Public Shared Sub EnableModelessKeyboardInterop(window As Window)
		End Sub
	End Class

	Public Class WindowsFormsHost
		Inherits FrameworkElement
	End Class
End Namespace
