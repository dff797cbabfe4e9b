' Configures a job that exports an Inventor sheet metal flat pattern to DXF and attaches the
' result as a dxf attachment. Both constructors assign the same export string, unfold flag and
' attachment type, so a change to the defaults must be made in both.
Imports System
Imports Zalnomex.Common.Vault.Enums

Namespace Models
	Public Class JobProcessorExportInventorSheetMetalDxf
		Inherits JobProcessorExportInventorModelBase

#Region "Properties"

		''' <summary>
		''' The value is a query-string style option list: a leading format name, then key=value
		''' pairs joined by '&amp;' after the '?'.
		''' </summary>
		Public Property ExportString As String
			Set(ByVal value As String)
				' String.Equals here is ordinal and case-sensitive, so only a textually different
				' string raises the change notification.
				If String.Equals(_ExportString, value) Then Return
				_ExportString = value
				OnAutoPropertyChanged()
			End Set
			Get
				Return _ExportString
			End Get
		End Property
		Private _ExportString As String

		'Tick this checkbox, if you want to unfold the flatpattern so that it ends up in the DXF.
		Public Property UnfoldIfFlatPatternIsMissing As Boolean
			Set(ByVal value As Boolean)
				If _UnfoldIfFlatPatternIsMissing = value Then Return
				_UnfoldIfFlatPatternIsMissing = value
				OnAutoPropertyChanged()
			End Set
			Get
				Return _UnfoldIfFlatPatternIsMissing
			End Get
		End Property
		Private _UnfoldIfFlatPatternIsMissing As Boolean
#End Region

#Region "Constructor"
		Public Sub New()
			MyBase.New("Inventor sheet metal dxf", "Inventor.Create.SheetMetal.dxf")
			' The SplineTolerance value is written with a comma as its decimal separator, and the
			' string is stored exactly as written.
			ExportString = "FLAT PATTERN DXF?AcadVersion=2000&OuterProfileLayer=0&InteriorProfilesLayer=0&InvisibleLayers=IV_TANGENT;IV_BEND;IV_BEND_DOWN;IV_TOOL_CENTER;IV_TOOL_CENTER_DOWN;IV_ARC_CENTERS;IV_OUTER_PROFILE;IV_INTERIOR_PROFILES;IV_FEATURE_PROFILES_DOWN;IV_ALTREP_FRONT;IV_ALTREP_BACK&SimplifySplines=True&MergeProfilesIntoPolyline=True&SplineTolerance=0,010"
			UnfoldIfFlatPatternIsMissing = False
			AttachmentType = AttachmentType.dxf
		End Sub

		''' <summary>
		''' This overload lets a caller choose the configuration name and job name, while keeping
		''' the same DXF defaults as the parameterless constructor.
		''' </summary>
		Public Sub New(ByVal jobProcessorConfigurationName As String, ByVal jobName As String)
			MyBase.New(jobProcessorConfigurationName, jobName)
			ExportString = "FLAT PATTERN DXF?AcadVersion=2000&OuterProfileLayer=0&InteriorProfilesLayer=0&InvisibleLayers=IV_TANGENT;IV_BEND;IV_BEND_DOWN;IV_TOOL_CENTER;IV_TOOL_CENTER_DOWN;IV_ARC_CENTERS;IV_OUTER_PROFILE;IV_INTERIOR_PROFILES;IV_FEATURE_PROFILES_DOWN;IV_ALTREP_FRONT;IV_ALTREP_BACK&SimplifySplines=True&MergeProfilesIntoPolyline=True&SplineTolerance=0,010"
			UnfoldIfFlatPatternIsMissing = False
			AttachmentType = AttachmentType.dxf
		End Sub
#End Region

	End Class
End Namespace
