' Abstract base for Inventor export jobs that produce model formats, adding model-state and
' iProperty-name options to the general export settings. Subclasses pass a display name and job
' name to its constructor, which fixes the model-state defaults before the subclass sets its own
' values. Each setter returns early on an unchanged value and otherwise stores it and calls
' OnPropertyChanged.
Namespace Models
Public MustInherit Class JobProcessorExportInventorModelBase
	Inherits JobProcessorExportInventorBase

	Public Sub New(name As String, jobName As String)
		MyBase.New(name, jobName)
		' The field already starts False, so this line raises no notification, while setting
		' IncludeAllModelStates to True on the next line does notify.
		IncludeModelStates = False
		IncludeAllModelStates = True
	End Sub

	Public Property IncludeModelStates() As Boolean
		Get
			Return Me._IncludeModelStates
		End Get
		Set
			If Me._IncludeModelStates = Value Then
				Return
			End If
			Me._IncludeModelStates = Value
			OnPropertyChanged(JobProcessorOptionsDefault.IncludeModelStates)
		End Set
	End Property

	Private _IncludeModelStates As Boolean

	Public Property IncludeAllModelStates() As Boolean
		Get
			Return Me._IncludeAllModelStates
		End Get
		Set
			If Me._IncludeAllModelStates = Value Then
				Return
			End If
			Me._IncludeAllModelStates = Value
			OnPropertyChanged(JobProcessorOptionsDefault.IncludeAllModelStates)
		End Set
	End Property

	Private _IncludeAllModelStates As Boolean

	Public Property IncludeModelStateiPropertyName() As String
		Get
			Return Me._IncludeModelStateiPropertyName
		End Get
		Set
			' This is an ordinal, case-sensitive check. The three string options start as Nothing,
			' so the first non-Nothing assignment, even an empty string, notifies.
			If String.Equals(Me._IncludeModelStateiPropertyName, Value, StringComparison.Ordinal) Then
				Return
			End If
			Me._IncludeModelStateiPropertyName = Value
			OnPropertyChanged(JobProcessorOptionsDefault.IncludeModelStateiPropertyName)
		End Set
	End Property

	Private _IncludeModelStateiPropertyName As String

	Public Property IncludeModelStateiPropertyValue() As String
		Get
			Return Me._IncludeModelStateiPropertyValue
		End Get
		Set
			If String.Equals(Me._IncludeModelStateiPropertyValue, Value, StringComparison.Ordinal) Then
				Return
			End If
			Me._IncludeModelStateiPropertyValue = Value
			OnPropertyChanged(JobProcessorOptionsDefault.IncludeModelStateiPropertyValue)
		End Set
	End Property

	Private _IncludeModelStateiPropertyValue As String

	Public Property ItemNumberiProperty() As String
		Get
			Return Me._ItemNumberiProperty
		End Get
		Set
			If String.Equals(Me._ItemNumberiProperty, Value, StringComparison.Ordinal) Then
				Return
			End If
			Me._ItemNumberiProperty = Value
			OnPropertyChanged(JobProcessorOptionsDefault.ItemNumberiProperty)
		End Set
	End Property


	Private _ItemNumberiProperty As String
End Class
End Namespace
