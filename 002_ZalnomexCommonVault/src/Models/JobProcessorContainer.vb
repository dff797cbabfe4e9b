' Holds a named job definition and the ordered list of job processor configurations it runs. The
' list is exposed as an untyped collection so that it can hold any of the processor classes tagged
' on the backing property. Whenever a list is assigned, its contents pass through
' ConfigurationService before being stored.
Imports System
Imports System.Collections.ObjectModel
Imports System.Xml.Serialization
Imports Zalnomex.Common.Interfaces
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Vault.Services
Namespace Models

	Public Class JobProcessorContainer
		Inherits ConfigurationBase
		<XmlElement>
		Public Property JobName As String

		<XmlArray("JobProcessors")>
		<XmlArrayItem(GetType(JobProcessorExportInventorXb), ElementName:="Inventor_x_b")>
		<XmlArrayItem(GetType(JobProcessorExportInventorXt), ElementName:="Inventor_x_t")>
		<XmlArrayItem(GetType(JobProcessorExportVisioPdf), ElementName:="Visio_pdf")>
		<XmlArrayItem(GetType(JobProcessorExportWordPdf), ElementName:="Word_pdf")>
		<XmlArrayItem(GetType(JobProcessorInventorPrint), ElementName:="Inventor_print")>
		<XmlArrayItem(GetType(JobProcessorInventoriLogic), ElementName:="Inventor_iLogic")>
		<XmlArrayItem(GetType(JobProcessorItemUpdate), ElementName:="ItemUpdate")>
		<XmlArrayItem(GetType(JobProcessorQueueJobGroup), ElementName:="QueueJobGroup")>
		<XmlArrayItem(GetType(JobProcessorSynchronizeAttachmentWithItem), ElementName:="SynchronizeAttachmentWithItem")>
		<XmlArrayItem(GetType(JobProcessorInventorPrint), ElementName:="Inventor_print")>
		<XmlArrayItem(GetType(JobProcessorInventoriLogic), ElementName:="Inventor_iLogic")>
		<XmlArrayItem(GetType(JobProcessorExportInventorSheetMetalDxf), ElementName:="Inventor_Create_SheetMetal_dxf")>
		<XmlArrayItem(GetType(JobProcessorExportInventorXt), ElementName:="Inventor_Create_x_t")>
		<XmlArrayItem(GetType(JobProcessorExportInventorStp), ElementName:="Inventor_Create_stp")>
		Private Property _jobProcessors As ObservableCollection(Of Object)


		''' <summary>
		''' Gets or sets JobProcessors.
		''' </summary>
		''' <value>The JobProcessors.</value>
		Public Property JobProcessors As ObservableCollection(Of Object)
			Get
				' Lazy creation means callers can add to JobProcessors without checking for
				' Nothing, even on an instance built by the serializer.
				If _jobProcessors Is Nothing Then
					_jobProcessors = New ObservableCollection(Of Object)
				End If

				Return _jobProcessors
			End Get
			Set(ByVal value As ObservableCollection(Of Object))
				' The comparison reads the property getter, so an unset backing field is first
				' replaced by an empty collection; assigning Nothing then still counts as a
				' change.
				If Object.Equals(Me.JobProcessors, value) Then Return
				_jobProcessors = value

				If _jobProcessors IsNot Nothing Then
					' The stored collection is whatever ToCommonConfigurations returns, not
					' necessarily the instance the caller passed in.
					_jobProcessors = ConfigurationService.ToCommonConfigurations(_jobProcessors)
				End If
				OnAutoPropertyChanged()

			End Set
		End Property

		''' <summary>
		''' The name goes to ConfigurationBase, and jobName is kept for the job definition.
		''' </summary>
		Public Sub New(ByVal name As String, ByVal jobName As String)
			MyBase.New(name)
			Me.JobName = jobName
		End Sub
	End Class

End Namespace
