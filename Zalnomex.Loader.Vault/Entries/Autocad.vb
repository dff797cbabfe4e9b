Namespace Zalnomex.Common.Extension.Entries
	''' <summary>
	''' Base of an extension's AutoCAD entry.
	''' </summary>
	Public Class Autocad
		Implements Entry

		Private Shared _instance As Autocad

		Public Shared ReadOnly Property Instance As Autocad
			Get
				Return _instance
			End Get
		End Property

		Public Property Loader As Object

		Public Overridable Sub Load(ByRef loader As Object) Implements Entry.Load
			Me.Loader = loader
			' Every class deriving from Autocad shares this one field, so Instance is the entry
			' whose Load ran last.
			_instance = Me
		End Sub
	End Class
End Namespace
