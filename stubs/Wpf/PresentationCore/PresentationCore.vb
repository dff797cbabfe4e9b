' Stand-in for WPF's PresentationCore, which Mono lacks: only the types the program names, with their
' kinds and bases, so that classes holding or deriving from them load where the job processor and the
' tests run. No user interface is drawn; nothing here has behaviour.
Namespace System.Windows
	Public MustInherit Class Visual
		Inherits DependencyObject
	End Class

	Public Class UIElement
		Inherits Visual
	End Class

	Public Class RoutedEventArgs
		Inherits EventArgs
	End Class

	Public Delegate Sub RoutedEventHandler(sender As Object, e As RoutedEventArgs)

	Public Class DragEventArgs
		Inherits RoutedEventArgs
	End Class

	Public Delegate Sub DragEventHandler(sender As Object, e As DragEventArgs)

	Public Class QueryContinueDragEventArgs
		Inherits RoutedEventArgs
	End Class

	Public Delegate Sub QueryContinueDragEventHandler(sender As Object, e As QueryContinueDragEventArgs)

	Public Enum DragAction
		[Continue]
		Drop
		Cancel
	End Enum

	<Flags>
	Public Enum DragDropEffects
		None = 0
		Copy = 1
		Move = 2
		Link = 4
		Scroll = &H80000000
		All = Copy Or Move Or Scroll
	End Enum

	Public Enum Visibility As Byte
		Visible
		Hidden
		Collapsed
	End Enum

	Public Enum TextWrapping
		WrapWithOverflow
		NoWrap
		Wrap
	End Enum

	Public Interface IDataObject
	End Interface

	''' <summary>
	''' Unlike WPF's Clipboard, this class has no members, so it can be named but cannot read or set
	''' the clipboard.
	''' </summary>
	Public NotInheritable Class Clipboard
	End Class

	Public NotInheritable Class DataFormats
	End Class
End Namespace

Namespace System.Windows.Input
	Public NotInheritable Class Cursor
	End Class

	Public NotInheritable Class Cursors
		''' <summary>
		''' WPF gives the system's busy cursor here; this is a bare object that only serves as a
		''' value to assign.
		''' </summary>
		Public Shared ReadOnly Property Wait As New Cursor()
	End Class

	Public NotInheritable Class Mouse
		''' <summary>The cursor shown over every window of the program; there is none here.</summary>
		Public Shared Property OverrideCursor As Cursor
	End Class

	Public Class KeyEventArgs
		Inherits RoutedEventArgs
	End Class

	Public Delegate Sub KeyEventHandler(sender As Object, e As KeyEventArgs)

	Public Class MouseButtonEventArgs
		Inherits RoutedEventArgs
	End Class

	Public Delegate Sub MouseButtonEventHandler(sender As Object, e As MouseButtonEventArgs)

	Public Class MouseWheelEventArgs
		Inherits RoutedEventArgs
	End Class

	Public Delegate Sub MouseWheelEventHandler(sender As Object, e As MouseWheelEventArgs)

	Public Class TextCompositionEventArgs
		Inherits RoutedEventArgs
	End Class

	Public Delegate Sub TextCompositionEventHandler(sender As Object, e As TextCompositionEventArgs)
End Namespace

Namespace System.Windows.Media
	Public MustInherit Class ImageSource
		Inherits Freezable
	End Class

	Public MustInherit Class Brush
		Inherits Freezable
	End Class

	Public NotInheritable Class SolidColorBrush
		Inherits Brush

		Protected Overrides Function CreateInstanceCore() As Freezable
			Return New SolidColorBrush()
		End Function
	End Class

	Public NotInheritable Class Brushes
	End Class
End Namespace

Namespace System.Windows.Media.Imaging
	Public MustInherit Class BitmapSource
		Inherits ImageSource
	End Class

	Public NotInheritable Class BitmapImage
		Inherits BitmapSource

		Protected Overrides Function CreateInstanceCore() As Freezable
			Return New BitmapImage()
		End Function
	End Class

	Public Enum BitmapCacheOption
		[Default] = 0
		OnDemand = 0
		OnLoad = 1
		None = 2
	End Enum
End Namespace
