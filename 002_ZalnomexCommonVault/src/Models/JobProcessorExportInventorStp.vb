' Configures a job that exports an Inventor model to STEP and attaches the result as an stp
' attachment. Both constructors default the application protocol to eAP203.
Imports System
Imports Zalnomex.Common.Vault.Enums

Namespace Models
	Public Class JobProcessorExportInventorStp
		Inherits JobProcessorExportInventorModelBase


#Region "Properties"

		''' <summary>
		''' Change notification fires only when the protocol actually differs from the stored value.
		''' </summary>
		Public Property ApplicationProtocolType As StepExportApplicationProtocols
			Set(ByVal value As StepExportApplicationProtocols)
				If _ApplicationProtocolType = value Then Return
				_ApplicationProtocolType = value
				OnAutoPropertyChanged()
			End Set
			Get
				Return _ApplicationProtocolType
			End Get
		End Property
		Private _ApplicationProtocolType As StepExportApplicationProtocols

#End Region

#Region "Constructor"
		''' <summary>
		''' The parameterless constructor is the one the serializer can use, and it supplies the
		''' fixed configuration and job names.
		''' </summary>
		Public Sub New()
			MyBase.New("Inventor stp", "Inventor.Create.stp")
			ApplicationProtocolType = StepExportApplicationProtocols.eAP203
			AttachmentType = AttachmentType.stp
		End Sub

		Public Sub New(ByVal jobProcessorConfigurationName As String, ByVal jobName As String)
			MyBase.New(jobProcessorConfigurationName, jobName)
			ApplicationProtocolType = StepExportApplicationProtocols.eAP203
			AttachmentType = AttachmentType.stp
		End Sub
#End Region

	End Class
End Namespace
