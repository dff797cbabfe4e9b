Namespace Models
''' <summary>
''' Each option property below follows one pattern: the setter returns early when the value is
''' unchanged, otherwise it stores the new value and calls OnPropertyChanged with a matching
''' JobProcessorOptionsDefault key.
''' </summary>
Public Class JobProcessorExportInventorPdf
    Inherits JobProcessorExportInventorBase

    Public Sub New()
		' The parameterless constructor passes a fixed configuration name and job name to the base
		' class, while the other forwards the caller's values.
		MyBase.New("Inventor pdf", "Inventor.Create.pdf")
		' Both constructors set the same defaults, so keep them in step. VectorResolution starts
		' at 400 and SheetRange covers all sheets.
		VectorResolution = 400
		SheetRange = Inventor.PrintRangeEnum.kPrintAllSheets
		AttachmentType = Enums.AttachmentType.pdf
	End Sub
	Public Sub New(jobProcessorConfigurationName As String, jobName As String)
		MyBase.New(jobProcessorConfigurationName, jobName)
		VectorResolution = 400
		SheetRange = Inventor.PrintRangeEnum.kPrintAllSheets
		AttachmentType = Enums.AttachmentType.pdf
	End Sub

	''' <summary>
	''' AllColorAsBlack and RemoveLineWeights are never set by a constructor, so both start False.
	''' </summary>
	Public Property AllColorAsBlack() As Boolean
		Get
			Return m_AllColorAsBlack
		End Get
		Set
			' Because of this early return, assigning the current value, such as False to a fresh
			' instance, raises no notification.
			If m_AllColorAsBlack = Value Then
				Return
			End If
			m_AllColorAsBlack = Value
			' The key passed here is per property, so a copied setter must also change its key or
			' it reports the wrong option.
			OnPropertyChanged(JobProcessorOptionsDefault.AllColorAsBlack)
		End Set
	End Property

	Private m_AllColorAsBlack As Boolean

	Public Property RemoveLineWeights() As Boolean
		Get
			Return m_RemoveLineWeights
		End Get
		Set
			If m_RemoveLineWeights = Value Then
				Return
			End If
			m_RemoveLineWeights = Value
			OnPropertyChanged(JobProcessorOptionsDefault.RemoveLineWeights)
		End Set
	End Property

	Private m_RemoveLineWeights As Boolean

	Public Property VectorResolution() As Integer
		Get
			Return m_VectorResolution
		End Get
		Set
			If m_VectorResolution = Value Then
				Return
			End If
			m_VectorResolution = Value
			OnPropertyChanged(JobProcessorOptionsDefault.VectorResolution)
		End Set
	End Property

	Private m_VectorResolution As Integer

	Public Property SheetRange() As Inventor.PrintRangeEnum
		Get
			Return m_SheetRange
		End Get
		Set
			' Comparison is by enum value, so reassigning kPrintAllSheets after construction
			' returns here.
			If m_SheetRange = Value Then
				Return
			End If
			m_SheetRange = Value
			OnPropertyChanged(JobProcessorOptionsDefault.SheetRange)
		End Set
	End Property

	Private m_SheetRange As Inventor.PrintRangeEnum

	''' <summary>
	''' CustomBeginSheet and CustomEndSheet start at 0. Nothing here checks them against each other
	''' or against SheetRange.
	''' </summary>
	Public Property CustomBeginSheet() As Integer
		Get
			Return m_CustomBeginSheet
		End Get
		Set
			If m_CustomBeginSheet = Value Then
				Return
			End If
			m_CustomBeginSheet = Value
			OnPropertyChanged(JobProcessorOptionsDefault.CustomBeginSheet)
		End Set
	End Property

	Private m_CustomBeginSheet As Integer

	Public Property CustomEndSheet() As Integer
		Get
			Return m_CustomEndSheet
		End Get
		Set
			If m_CustomEndSheet = Value Then
				Return
			End If
			m_CustomEndSheet = Value
			OnPropertyChanged(JobProcessorOptionsDefault.CustomEndSheet)
		End Set
	End Property

	Private m_CustomEndSheet As Integer
End Class
End Namespace
