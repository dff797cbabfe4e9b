' Holds STEP export options carried inside the 3D PDF job. Its setters store values without
' comparing them or raising change notifications. The constructor sets the protocol to eAP203, a
' fit tolerance of 0.001 and sketches on.
Imports Zalnomex.Common.Vault.Enums

Namespace Models
Public Class STEPFileOptions
	Public Sub New()
		ApplicationProtocolType = StepExportApplicationProtocols.eAP203
		' Text fields start as empty strings rather than Nothing, so readers need not guard
		' against Nothing unless a caller assigns it later.
		Author = String.Empty
		Authorization = String.Empty
		Description = String.Empty
		ExportFitTolerance = 0.001
		IncludeSketches = True
		Organization = String.Empty
	End Sub

	Public Property ApplicationProtocolType() As StepExportApplicationProtocols

	Public Property Author() As String
		Get
			Return m_Author
		End Get
		Set
			m_Author = Value
		End Set
	End Property

	Private m_Author As String

	Public Property Authorization() As String
		Get
			Return m_Authorization
		End Get
		Set
			m_Authorization = Value
		End Set
	End Property

	Private m_Authorization As String

	Public Property Description() As String
		Get
			Return m_Description
		End Get
		Set
			m_Description = Value
		End Set
	End Property

	Private m_Description As String

	''' <summary>
	''' Any Double is accepted, including zero or negative values.
	''' </summary>
	Public Property ExportFitTolerance() As Double
		Get
			Return m_ExportFitTolerance
		End Get
		Set
			m_ExportFitTolerance = Value
		End Set
	End Property

	Private m_ExportFitTolerance As Double

	Public Property IncludeSketches() As Boolean
		Get
			Return m_IncludeSketches
		End Get
		Set
			m_IncludeSketches = Value
		End Set
	End Property

	Private m_IncludeSketches As Boolean

	Public Property Organization() As String
		Get
			Return m_Organization
		End Get
		Set
			m_Organization = Value
		End Set
	End Property

	Private m_Organization As String
End Class
End Namespace
