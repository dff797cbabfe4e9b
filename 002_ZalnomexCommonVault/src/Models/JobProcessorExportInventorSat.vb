' Holds settings for an Inventor SAT export job attached as sat, adding one Boolean option for
' exporting body names to the model-base settings.
Imports Zalnomex.Common.Vault.Enums

Namespace Models
Public Class JobProcessorExportInventorSat
	Inherits JobProcessorExportInventorModelBase

	Public Sub New()
		MyBase.New("Inventor sat", "Inventor.Create.sat")
		Me.AttachmentType = AttachmentType.sat
	End Sub

	Public Property ExportBodyNames() As Boolean
		Get
			Return m_ExportBodyNames
		End Get
		Set
			If m_ExportBodyNames = Value Then
				Return
			End If
			m_ExportBodyNames = Value
			OnPropertyChanged(JobProcessorOptionsDefault.ExportBodyNames)
		End Set
	End Property

	Private m_ExportBodyNames As Boolean
End Class
End Namespace
