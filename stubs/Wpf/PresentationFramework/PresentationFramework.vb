' Stand-in for WPF's PresentationFramework, which Mono lacks: only the types the program names, with
' their kinds and bases, so that classes holding or deriving from them load where the job processor and
' the tests run. No window is shown; what a view would do when it is created is not done.
Imports System.Globalization

Namespace System.Windows
	Public Class FrameworkElement
		Inherits UIElement

		''' <summary>
		''' Unlike WPF, where an element without its own value takes its parent's, this is a plain
		''' stored value: it is not inherited and raises no change notice.
		''' </summary>
		Public Property DataContext As Object
	End Class

	Public Class FrameworkContentElement
		Inherits ContentElement
	End Class

	Public Class ContentElement
		Inherits DependencyObject
	End Class

	Public Class Window
		Inherits Controls.ContentControl

		Public Property ShowActivated As Boolean = True

		''' <summary>
		''' Shows nothing and returns at once, where WPF would display the window.
		''' </summary>
		Public Sub Show()
		End Sub

		''' <summary>No one can answer here: the window closes at once, without a result (False).</summary>
		Public Function ShowDialog() As Boolean?
			Return False
		End Function

		''' <summary>
		''' Unlike WPF, closing here raises no Closing or Closed event.
		''' </summary>
		Public Sub Close()
		End Sub
	End Class

	Public Class Application
		Inherits Threading.DispatcherObject

		''' <summary>Builds a view from its compiled markup, which can't be done without WPF.</summary>
		Public Shared Sub LoadComponent(component As Object, resourceLocator As Uri)
			Throw New PlatformNotSupportedException("WPF views can't be shown here")
		End Sub
	End Class

	''' <summary>
	''' A message box: the text is written to the error output and the box closes with the answer a test
	''' gave for it, else, with no one to answer it, with its given default result or None.
	''' </summary>
	Public NotInheritable Class MessageBox

		''' <summary>The answers to the next boxes, in their order, as a test gives them.</summary>
		Public Shared ReadOnly Answers As New Queue(Of MessageBoxResult)

		Public Shared Function Show(messageBoxText As String) As MessageBoxResult
			Return Answer(messageBoxText, "", MessageBoxButton.OK, MessageBoxImage.None, MessageBoxResult.None)
		End Function

		Public Shared Function Show(owner As Window, messageBoxText As String) As MessageBoxResult
			Return Answer(messageBoxText, "", MessageBoxButton.OK, MessageBoxImage.None, MessageBoxResult.None)
		End Function

		Public Shared Function Show(messageBoxText As String, caption As String) As MessageBoxResult
			Return Answer(messageBoxText, caption, MessageBoxButton.OK, MessageBoxImage.None, MessageBoxResult.None)
		End Function

		Public Shared Function Show(owner As Window, messageBoxText As String, caption As String) As MessageBoxResult
			Return Answer(messageBoxText, caption, MessageBoxButton.OK, MessageBoxImage.None, MessageBoxResult.None)
		End Function

		Public Shared Function Show(messageBoxText As String, caption As String, button As MessageBoxButton) As MessageBoxResult
			Return Answer(messageBoxText, caption, button, MessageBoxImage.None, MessageBoxResult.None)
		End Function

		Public Shared Function Show(owner As Window, messageBoxText As String, caption As String, button As MessageBoxButton) As MessageBoxResult
			Return Answer(messageBoxText, caption, button, MessageBoxImage.None, MessageBoxResult.None)
		End Function

		Public Shared Function Show(messageBoxText As String, caption As String, button As MessageBoxButton, icon As MessageBoxImage) As MessageBoxResult
			Return Answer(messageBoxText, caption, button, icon, MessageBoxResult.None)
		End Function

		Public Shared Function Show(owner As Window, messageBoxText As String, caption As String, button As MessageBoxButton, icon As MessageBoxImage) As MessageBoxResult
			Return Answer(messageBoxText, caption, button, icon, MessageBoxResult.None)
		End Function

		Public Shared Function Show(messageBoxText As String, caption As String, button As MessageBoxButton, icon As MessageBoxImage, defaultResult As MessageBoxResult) As MessageBoxResult
			Return Answer(messageBoxText, caption, button, icon, defaultResult)
		End Function

		Public Shared Function Show(owner As Window, messageBoxText As String, caption As String, button As MessageBoxButton, icon As MessageBoxImage, defaultResult As MessageBoxResult) As MessageBoxResult
			Return Answer(messageBoxText, caption, button, icon, defaultResult)
		End Function

		Public Shared Function Show(messageBoxText As String, caption As String, button As MessageBoxButton, icon As MessageBoxImage, defaultResult As MessageBoxResult, options As MessageBoxOptions) As MessageBoxResult
			Return Answer(messageBoxText, caption, button, icon, defaultResult)
		End Function

		Public Shared Function Show(owner As Window, messageBoxText As String, caption As String, button As MessageBoxButton, icon As MessageBoxImage, defaultResult As MessageBoxResult, options As MessageBoxOptions) As MessageBoxResult
			Return Answer(messageBoxText, caption, button, icon, defaultResult)
		End Function

		''' <summary>
		''' The owner and options never reach this, and the buttons and icon are ignored: a queued
		''' answer is returned even when the box has no such button, such as Yes for an OK box, and
		''' with no answer queued a plain OK box gives None, where WPF gives OK.
		''' </summary>
		Private Shared Function Answer(messageBoxText As String, caption As String, button As MessageBoxButton, icon As MessageBoxImage, defaultResult As MessageBoxResult) As MessageBoxResult
			Console.Error.WriteLine($"{caption}: {messageBoxText}")
			If Answers.Count > 0 Then Return Answers.Dequeue()
			Return defaultResult
		End Function
	End Class

	<Flags>
	Public Enum MessageBoxOptions
		None = 0
	End Enum

	Public Enum MessageBoxButton
		OK = 0
		OKCancel = 1
		YesNoCancel = 3
		YesNo = 4
	End Enum

	Public Enum MessageBoxImage
		None = 0
		[Error] = 16
		Question = 32
		Warning = 48
		Information = 64
	End Enum

	Public Enum MessageBoxResult
		None = 0
		OK = 1
		Cancel = 2
		Yes = 6
		No = 7
	End Enum

	Public Enum HorizontalAlignment
		Left
		Center
		Right
		Stretch
	End Enum

	Public Enum VerticalAlignment
		Top
		Center
		Bottom
		Stretch
	End Enum

	Public Enum WindowStartupLocation
		Manual
		CenterScreen
		CenterOwner
	End Enum

	<Flags>
	Public Enum FrameworkPropertyMetadataOptions
		None = 0
		BindsTwoWayByDefault = 256
	End Enum

	Public Class FrameworkPropertyMetadata
		Inherits PropertyMetadata
	End Class

	''' <summary>
	''' Unlike WPF's Thickness, this has no constructors taking lengths, so a value is built only
	''' through its four properties.
	''' </summary>
	Public Structure Thickness
		Public Property Left As Double
		Public Property Top As Double
		Public Property Right As Double
		Public Property Bottom As Double
	End Structure

	Public NotInheritable Class SystemParameters
	End Class

	Public Class RoutedPropertyChangedEventArgs(Of T)
		Inherits RoutedEventArgs
	End Class

	Public Delegate Sub RoutedPropertyChangedEventHandler(Of T)(sender As Object, e As RoutedPropertyChangedEventArgs(Of T))
End Namespace

Namespace System.Windows.Controls
	Public Class Control
		Inherits FrameworkElement
	End Class

	Public Class ContentControl
		Inherits Control
	End Class

	Public Class HeaderedContentControl
		Inherits ContentControl
	End Class

	Public Class UserControl
		Inherits ContentControl
	End Class

	Public Class Label
		Inherits ContentControl
	End Class

	Public Class ScrollViewer
		Inherits ContentControl
	End Class

	Public Class TabItem
		Inherits HeaderedContentControl
	End Class

	Public Class Button
		Inherits Primitives.ButtonBase
	End Class

	Public Class CheckBox
		Inherits Primitives.ToggleButton
	End Class

	Public Class ItemsControl
		Inherits Control
	End Class

	''' <summary>
	''' SelectedItems here is a fixed list that nothing fills, unlike WPF, where it follows the
	''' user's selection.
	''' </summary>
	Public Class ListBox
		Inherits Primitives.Selector

		''' <summary>The items the user selected.</summary>
		Public ReadOnly Property SelectedItems As Collections.IList = New Collections.ArrayList()
	End Class

	Public Class ListView
		Inherits ListBox
	End Class

	Public Class ComboBox
		Inherits Primitives.Selector
	End Class

	Public Class TabControl
		Inherits Primitives.Selector
	End Class

	Public Class TreeView
		Inherits ItemsControl
	End Class

	Public Class DataGrid
		Inherits Primitives.MultiSelector
	End Class

	Public Class DatePicker
		Inherits Control
	End Class

	Public Class TextBlock
		Inherits FrameworkElement
	End Class

	Public Class TextBox
		Inherits Primitives.TextBoxBase

		Public Property Text As String
	End Class

	Public Class Decorator
		Inherits FrameworkElement
	End Class

	Public Class Border
		Inherits Decorator
	End Class

	Public MustInherit Class Panel
		Inherits FrameworkElement
	End Class

	Public Class Grid
		Inherits Panel
	End Class

	Public Class DockPanel
		Inherits Panel
	End Class

	Public Class StackPanel
		Inherits Panel
	End Class

	Public Class WrapPanel
		Inherits Panel
	End Class

	Public Class DefinitionBase
		Inherits FrameworkContentElement
	End Class

	Public Class ColumnDefinition
		Inherits DefinitionBase
	End Class

	Public Class RowDefinition
		Inherits DefinitionBase
	End Class

	Public NotInheritable Class ColumnDefinitionCollection
	End Class

	Public NotInheritable Class ItemCollection
	End Class

	Public Class UIElementCollection
	End Class

	Public Class SelectionChangedEventArgs
		Inherits RoutedEventArgs
	End Class

	Public Delegate Sub SelectionChangedEventHandler(sender As Object, e As SelectionChangedEventArgs)

	Public Class TextChangedEventArgs
		Inherits RoutedEventArgs
	End Class

	Public Delegate Sub TextChangedEventHandler(sender As Object, e As TextChangedEventArgs)

	Public Enum SelectionMode
		[Single]
		Multiple
		Extended
	End Enum
End Namespace

Namespace System.Windows.Controls.Primitives
	Public MustInherit Class ButtonBase
		Inherits ContentControl
	End Class

	Public Class ToggleButton
		Inherits ButtonBase
	End Class

	Public MustInherit Class Selector
		Inherits ItemsControl

		''' <summary>
		''' Setting this raises no SelectionChanged here, unlike WPF, where a change of selection
		''' does.
		''' </summary>
		Public Property SelectedItem As Object

		''' <summary>Raised when the user selects another item; no one selects here.</summary>
		Public Event SelectionChanged As SelectionChangedEventHandler
	End Class

	Public MustInherit Class MultiSelector
		Inherits Selector
	End Class

	Public MustInherit Class TextBoxBase
		Inherits Control
	End Class

	Public Class StatusBar
		Inherits ItemsControl
	End Class
End Namespace

Namespace System.Windows.Data
	Public Interface IValueConverter
		Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object
		Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object
	End Interface
End Namespace

Namespace System.Windows.Markup
	Public Interface IStyleConnector
		Sub Connect(connectionId As Integer, target As Object)
	End Interface
End Namespace

Namespace System.Windows.Interop
	Public NotInheritable Class WindowInteropHelper
	End Class
End Namespace

Namespace Microsoft.Win32
	Public MustInherit Class CommonDialog
	End Class

	Public MustInherit Class FileDialog
		Inherits CommonDialog
	End Class

	Public NotInheritable Class OpenFileDialog
		Inherits FileDialog
	End Class

	Public NotInheritable Class SaveFileDialog
		Inherits FileDialog
	End Class
End Namespace
