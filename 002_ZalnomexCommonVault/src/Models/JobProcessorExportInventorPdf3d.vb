' Holds settings for an Inventor 3D PDF export job attached as pdf. The constructor gives each
' collection a fresh empty ObservableCollection, creates a default STEPFileOptions, picks low
' visualization accuracy and turns on use of Inventor, leaving ExportAllProperties False. Scalar
' setters compare values, while the collection and STEP options setters compare references, so
' changing the contents of an existing instance raises no notification from these setters.
Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Vault.Enums

Namespace Models
Public Class JobProcessorExportInventorPdf3d
	Inherits JobProcessorExportInventorModelBase

	Public Sub New()
		MyBase.New("Inventor pdf3d", "Inventor.Create.pdf3d")
		' Each collection gets its own instance, so items added to one list never appear in
		' another, and none of the three collection getters returns Nothing right after
		' construction.
		ExportProperties = New ObservableCollection(Of String)()
		ExportTemplates = New ObservableCollection(Of String)()
		GenerateAndAttachStepFile = False
		LimitToEntitiesInDvrs = False
		StepFileOptions = New STEPFileOptions()
		VisualizationQuality = Inventor.AccuracyEnum.kLow
		ExportAllViews = False
		ExportViews = New ObservableCollection(Of String)()
		UseInventor = True
		AttachmentType = AttachmentType.pdf
	End Sub

	Public Property ExportAllProperties() As Boolean
		Get
			Return m_ExportAllProperties
		End Get
		Set
			If m_ExportAllProperties = Value Then
				Return
			End If
			m_ExportAllProperties = Value
			OnPropertyChanged(JobProcessorOptionsDefault.ExportAllProperties)
		End Set
	End Property

	Private m_ExportAllProperties As Boolean

	Public Property ExportProperties() As ObservableCollection(Of String)
		Get
			Return m_ExportProperties
		End Get
		Set
			' Equals here is the shared Object.Equals, and ObservableCollection does not override
			' it, so only assigning the very same instance is skipped; a new collection with
			' identical items still notifies.
			If Equals(ExportProperties, Value) Then
				Return
			End If
			' Adding or removing items on the stored collection bypasses this setter, so such
			' edits surface only through the collection's own CollectionChanged event.
			m_ExportProperties = Value
			OnPropertyChanged(JobProcessorOptionsDefault.ExportProperties)
		End Set
	End Property

	Private m_ExportProperties As ObservableCollection(Of String)

	Public Property ExportTemplates() As ObservableCollection(Of String)
		Get
			Return m_ExportTemplates
		End Get
		Set
			If Equals(ExportTemplates, Value) Then
				Return
			End If
			m_ExportTemplates = Value
			OnPropertyChanged(JobProcessorOptionsDefault.ExportTemplates)
		End Set
	End Property

	Private m_ExportTemplates As ObservableCollection(Of String)

	Public Property GenerateAndAttachStepFile() As Boolean
		Get
			Return m_GenerateAndAttachStepFile
		End Get
		Set
			If m_GenerateAndAttachStepFile = Value Then
				Return
			End If
			m_GenerateAndAttachStepFile = Value
			OnPropertyChanged(JobProcessorOptionsDefault.GenerateAndAttachStepFile)
		End Set
	End Property

	Private m_GenerateAndAttachStepFile As Boolean

	Public Property LimitToEntitiesInDvrs() As Boolean
		Get
			Return m_LimitToEntitiesInDvrs
		End Get
		Set
			If m_LimitToEntitiesInDvrs = Value Then
				Return
			End If
			m_LimitToEntitiesInDvrs = Value
			OnPropertyChanged(JobProcessorOptionsDefault.LimitToEntitiesInDvrs)
		End Set
	End Property

	Private m_LimitToEntitiesInDvrs As Boolean

	Public Property StepFileOptions() As STEPFileOptions
		Get
			Return m_StepFileOptions
		End Get
		Set
			' STEPFileOptions has no Equals override, so this is a reference check, and edits to
			' the stored object's own properties are never reported through this class.
			If Equals(m_StepFileOptions, Value) Then
				Return
			End If
			m_StepFileOptions = Value
			OnPropertyChanged(JobProcessorOptionsDefault.StepFileOptions)
		End Set
	End Property

	Private m_StepFileOptions As STEPFileOptions

	Public Property VisualizationQuality() As Inventor.AccuracyEnum
		Get
			Return m_VisualizationQuality
		End Get
		Set
			If m_VisualizationQuality = Value Then
				Return
			End If
			m_VisualizationQuality = Value
			OnPropertyChanged(JobProcessorOptionsDefault.VisualizationQuality)
		End Set
	End Property

	Private m_VisualizationQuality As Inventor.AccuracyEnum

	Public Property ExportAllViews() As Boolean
		Get
			Return m_ExportAllViews
		End Get
		Set
			If m_ExportAllViews = Value Then
				Return
			End If
			m_ExportAllViews = Value
			OnPropertyChanged(JobProcessorOptionsDefault.ExportAllViews)
		End Set
	End Property

	Private m_ExportAllViews As Boolean

	Public Property ExportViews() As ObservableCollection(Of String)
		Get
			Return m_ExportViews
		End Get
		Set
			If Equals(ExportViews, Value) Then
				Return
			End If
			m_ExportViews = Value
			OnPropertyChanged(JobProcessorOptionsDefault.ExportViews)
		End Set
	End Property

	Private m_ExportViews As ObservableCollection(Of String)

	''' <summary>
	''' This is overridden with its own backing field, as in the image job. The constructor sets it
	''' True, which notifies because the field starts False.
	''' </summary>
	Public Overrides Property UseInventor() As Boolean
		Get
			Return Me.m_UseInventor
		End Get
		Set
			If Me.m_UseInventor = Value Then
				Return
			End If
			Me.m_UseInventor = Value
			OnPropertyChanged(JobProcessorOptionsDefault.UseInventor)
		End Set
	End Property

	Private m_UseInventor As Boolean
End Class
End Namespace
