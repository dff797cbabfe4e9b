' Holds settings for an Inventor DWF publishing job whose result is attached as dwfx. Each setter
' stores a changed value and calls OnPropertyChanged with a JobProcessorOptionsDefault key, and
' returns early when the value is the same.
Imports Zalnomex.Common.Vault.Enums

Namespace Models
Public Class JobProcessorExportInventorDwf
    Inherits JobProcessorExportInventorBase

    Public Sub New()
		MyBase.New("Inventor dwf", "Inventor.Create.dwf")
		' The field starts False, so this assignment changes it and raises a notification during
		' construction.
		Me.PublishAllSheets = True
		Me.AttachmentType = AttachmentType.dwfx
	End Sub

	Public Sub New(jobProcessorConfigurationName As String, jobName As String)
		MyBase.New(jobProcessorConfigurationName, jobName)
		Me.PublishAllSheets = True
		Me.AttachmentType = AttachmentType.dwfx
	End Sub

	''' <summary>
	''' Neither constructor assigns this, so it holds the enum's default value until it is set.
	''' </summary>
	Public Property PublishMode As Inventor.DWFPublishModeEnum
		Get
			Return Me._PublishMode
		End Get
		Set(value As Inventor.DWFPublishModeEnum)
			If Me._PublishMode = value Then
				Return
			End If
			Me._PublishMode = value
			OnPropertyChanged(JobProcessorOptionsDefault.PublishMode)
		End Set
	End Property

	Public Property PublishAllSheets() As Boolean
		Get
			Return _PublishAllSheets
		End Get
		Set
			If _PublishAllSheets = Value Then
				Return
			End If
			_PublishAllSheets = Value
			OnPropertyChanged(JobProcessorOptionsDefault.PublishAllSheets)
		End Set
	End Property

	Private _PublishMode As Inventor.DWFPublishModeEnum
    Private _PublishAllSheets As Boolean
End Class
End Namespace
