Imports PropertyChanged

Namespace Models
	''' <summary>
	''' An entity class a menu is shown on (FILE, FLDR, ITEM, CO, CUSTENT, LINK), and whether it is
	''' chosen. For a custom object class InternalId holds the name of its definition.
	''' </summary>
	<AddINotifyPropertyChangedInterface>
	Public Class EntityClass

		Public Property ClassId As String

		Public Property ClassIdChecked As Boolean

		Public Property InternalId As String

		Public Sub New(classId As String)
			Me.ClassId = classId
		End Sub

	End Class
End Namespace
