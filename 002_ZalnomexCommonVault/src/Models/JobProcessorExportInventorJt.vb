' Holds settings for an Inventor JT export job attached as jt. It is built on the model base, so
' the model-state options apply too. The constructor turns on export of work planes, axes, points
' and sketches, and sets the JT version, output type and B-rep type, while ConfigFilePath stays
' Nothing. Each setter stores and notifies only when the new value differs from the old one.
Imports Zalnomex.Common.Vault.Enums

Namespace Models
Public Class JobProcessorExportInventorJt
	Inherits JobProcessorExportInventorModelBase

	Public Sub New()
		MyBase.New("Inventor jt", "Inventor.Create.jt")
		Me.WorkPlaneExport = True
		Me.WorkAxesExport = True
		Me.WorkPointExport = True
		Me.IncludeSketches = True
		' Version is a Double compared with exact equality, so assigning 10.5 again does nothing,
		' but a computed value that is off by rounding counts as a change.
		Me.Version = 10.5
		Me.OutputFileType = JtExportOutput.BrepAndFacets
		Me.XTBrep = JtExportBredType.XTBrep
		' The field already defaults to 0, so this assignment returns early in the setter and
		' raises no notification; it only records the intended default.
		Me.FileStructure = 0
		Me.AttachmentType = AttachmentType.jt
	End Sub

	Public Property WorkPlaneExport() As Boolean
		Get
			Return m_WorkPlaneExport
		End Get
		Set
			If m_WorkPlaneExport = Value Then
				Return
			End If
			m_WorkPlaneExport = Value
			OnPropertyChanged(JobProcessorOptionsDefault.WorkPlaneExport)
		End Set
	End Property

	Private m_WorkPlaneExport As Boolean

	Public Property WorkAxesExport() As Boolean
		Get
			Return m_WorkAxesExport
		End Get
		Set
			If m_WorkAxesExport = Value Then
				Return
			End If
			m_WorkAxesExport = Value
			OnPropertyChanged(JobProcessorOptionsDefault.WorkAxesExport)
		End Set
	End Property

	Private m_WorkAxesExport As Boolean

	Public Property WorkPointExport() As Boolean
		Get
			Return m_WorkPointExport
		End Get
		Set
			If m_WorkPointExport = Value Then
				Return
			End If
			m_WorkPointExport = Value
			OnPropertyChanged(JobProcessorOptionsDefault.WorkPointExport)
		End Set
	End Property

	Private m_WorkPointExport As Boolean

	Public Property IncludeSketches() As Boolean
		Get
			Return m_IncludeSketches
		End Get
		Set
			If m_IncludeSketches = Value Then
				Return
			End If
			m_IncludeSketches = Value
			OnPropertyChanged(JobProcessorOptionsDefault.IncludeSketches)
		End Set
	End Property

	Private m_IncludeSketches As Boolean

	Public Property Version() As Double
		Get
			Return m_Version
		End Get
		Set
			If m_Version = Value Then
				Return
			End If
			m_Version = Value
			OnPropertyChanged(JobProcessorOptionsDefault.Version)
		End Set
	End Property

	Private m_Version As Double

	Public Property ConfigFilePath() As String
		Get
			Return m_ConfigFilePath
		End Get
		Set
			' The comparison is ordinal, and Nothing and an empty path are treated as different
			' values.
			If String.Equals(m_ConfigFilePath, Value, StringComparison.Ordinal) Then
				Return
			End If
			m_ConfigFilePath = Value
			OnPropertyChanged(JobProcessorOptionsDefault.ConfigFilePath)
		End Set
	End Property

	Private m_ConfigFilePath As String

	''' <summary>
	''' The constructor sets this to BrepAndFacets, which notifies only if that member differs from
	''' the enum's default.
	''' </summary>
	Public Property OutputFileType() As JtExportOutput
		Get
			Return m_OutputFileType
		End Get
		Set
			If m_OutputFileType = Value Then
				Return
			End If
			m_OutputFileType = Value
			OnPropertyChanged(JobProcessorOptionsDefault.OutputFileType)
		End Set
	End Property

	Private m_OutputFileType As JtExportOutput

	Public Property XTBrep() As JtExportBredType
		Get
			Return m_XTBrep
		End Get
		Set
			If m_XTBrep = Value Then
				Return
			End If
			m_XTBrep = Value
			OnPropertyChanged(JobProcessorOptionsDefault.XTBrep)
		End Set
	End Property

	Private m_XTBrep As JtExportBredType

	''' <summary>
	''' This is a plain Integer with no range check, so any number is stored as given.
	''' </summary>
	Public Property FileStructure() As Integer
		Get
			Return m_FileStructure
		End Get
		Set
			If m_FileStructure = Value Then
				Return
			End If
			m_FileStructure = Value
			OnPropertyChanged(JobProcessorOptionsDefault.FileStructure)
		End Set
	End Property

	Private m_FileStructure As Integer
End Class
End Namespace
