' Stand-in for the PDM system's client SDK: the dialogs of the framework's forms library (printed when no window can be shown).
Imports System.Windows.Forms

Namespace Autodesk.DataManagement.Client.Framework.Forms

	''' <summary>
	''' The framework's dialogs. A message box is shown only in a program with a user session and a running
	''' Windows Forms message loop (an explorer); anywhere else (tests, the job processor, console hosts) the
	''' message is written to the console and nothing waits for a user.
	''' </summary>
	Public NotInheritable Class Library

		Private Sub New()
		End Sub

		Public Shared Sub ShowError(exception As Exception, caption As String)
			ShowError(exception.Message, caption)
		End Sub

		Public Shared Sub ShowError(message As String, caption As String)
			If CanShowWindows Then
				MessageBox.Show(message, caption, MessageBoxButtons.OK, MessageBoxIcon.Error)
			Else
				Console.Error.WriteLine($"Error: {caption}: {message}")
			End If
		End Sub

		Friend Shared ReadOnly Property CanShowWindows As Boolean
			Get
				Return Environment.UserInteractive AndAlso Application.MessageLoop
			End Get
		End Property

	End Class

End Namespace

Namespace Autodesk.DataManagement.Client.Framework.Forms.Currency

	''' <summary>An entry of a context menu; the control that shows it calls OnExecute with the item and its state.</summary>
	Public Class MenuItem

		''' <summary>What the menu passes back to OnExecute.</summary>
		Public Class MenuItemState
		End Class

		Public Sub New(text As String, Optional image As Drawing.Image = Nothing, Optional state As MenuItemState = Nothing)
			Me.Text = text
			Me.Image = image
			Me.State = state
		End Sub

		Public Property Text As String
		Public Property Image As Drawing.Image
		Public Property State As MenuItemState
		Public Property OnExecute As Action(Of MenuItem, MenuItemState)
		Public ReadOnly Property SubMenuItems As New List(Of MenuItem)

		Public Overrides Function ToString() As String
			Return Text
		End Function

	End Class

End Namespace
