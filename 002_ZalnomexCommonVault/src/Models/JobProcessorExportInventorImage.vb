' Holds settings for an Inventor image-render job. The constructor sets a 200 by 200 size and
' turns on hiding of work features, the iso view and use of Inventor, while View is left Nothing.
' Every setter skips unchanged values and otherwise notifies through OnPropertyChanged with its
' JobProcessorOptionsDefault key.
Imports Zalnomex.Common.Vault.Enums

Namespace Models
Public Class JobProcessorExportInventorImage
	Inherits JobProcessorExportInventorBase

	Public Sub New()
		MyBase.New("Inventor image", "Inventor.Create.image")
		Height = 200
		Width = 200
		HideWorkFeatures = True
		SetIsoView = True
		UseInventor = True
	End Sub

	''' <summary>
	''' Any Integer is accepted here, including zero or negative sizes, because no range is
	''' enforced.
	''' </summary>
	Public Property Height() As Integer
		Get
			Return m_Height
		End Get
		Set
			If m_Height = Value Then
				Return
			End If
			m_Height = Value
			OnPropertyChanged(JobProcessorOptionsDefault.Height)
		End Set
	End Property

	Private m_Height As Integer

	Public Property Width() As Integer
		Get
			Return m_Width
		End Get
		Set
			If m_Width = Value Then
				Return
			End If
			m_Width = Value
			OnPropertyChanged(JobProcessorOptionsDefault.Width)
		End Set
	End Property

	Private m_Width As Integer

	Public Property HideWorkFeatures() As Boolean
		Get
			Return m_HideWorkFeatures
		End Get
		Set
			If m_HideWorkFeatures = Value Then
				Return
			End If
			m_HideWorkFeatures = Value
			OnPropertyChanged(JobProcessorOptionsDefault.HideWorkFeatures)
		End Set
	End Property

	Private m_HideWorkFeatures As Boolean

	Public Property View() As String
		Get
			Return Me.m_View
		End Get
		Set
			' The comparison is ordinal, so a view name that differs only in case still counts as
			' a change.
			If String.Equals(Me.m_View, Value, StringComparison.Ordinal) Then
				Return
			End If
			Me.m_View = Value
			OnPropertyChanged(JobProcessorOptionsDefault.View)
		End Set
	End Property

	Private m_View As String

	Public Property SetIsoView() As Boolean
		Get
			Return Me.m_SetIsoView
		End Get
		Set
			If Me.m_SetIsoView = Value Then
				Return
			End If
			Me.m_SetIsoView = Value
			OnPropertyChanged(JobProcessorOptionsDefault.SetIsoView)
		End Set
	End Property

	Private m_SetIsoView As Boolean

	''' <summary>
	''' This overrides the base property with a separate backing field, so this class's getter and
	''' setter read and write m_UseInventor only.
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
