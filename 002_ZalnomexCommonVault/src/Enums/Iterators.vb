Namespace Enums
	''' <summary>
	''' The members of the enums, in the order of their values.
	''' </summary>
	Public NotInheritable Class Iterators

		Public Shared ReadOnly Property AttachmentTypes As IEnumerable(Of AttachmentType)
			Get
				Return [Enum].GetValues(GetType(AttachmentType)).Cast(Of AttachmentType)()
			End Get
		End Property

	End Class
End Namespace
