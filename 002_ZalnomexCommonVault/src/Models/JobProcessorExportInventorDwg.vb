' Holds settings for an Inventor DWG export job whose result is attached as dwg, and keeps its
' Configuration value in a field of its own.
Namespace Models
Public Class JobProcessorExportInventorDwg
	Inherits JobProcessorExportInventorDwgDxfBase

	Public Sub New()
		MyBase.New("Inventor dwg", "Inventor.Create.dwg")
		Me.AttachmentType = Zalnomex.Common.Vault.Enums.AttachmentType.dwg
	End Sub

	Public Sub New(ByVal jobProcessorConfigurationName As String, ByVal jobName As String)
		MyBase.New(jobProcessorConfigurationName, jobName)
		Me.AttachmentType = Zalnomex.Common.Vault.Enums.AttachmentType.dwg
	End Sub


	Public Overrides Property Configuration() As String
		Get
			Return Me.m_Configuration
		End Get
		Set
			' Ordinal comparison means "a" to "A" counts as a change, and Nothing to an empty
			' string also notifies, while Nothing to Nothing does not.
			If String.Equals(Me.m_Configuration, Value, StringComparison.Ordinal) Then
				Return
			End If
			Me.m_Configuration = Value
			OnPropertyChanged(JobProcessorOptionsDefault.Configuration)
		End Set
	End Property

	Private m_Configuration As String
End Class
End Namespace
