' Wraps one export configuration object in a view model that notifies bound listeners when the
' whole configuration is replaced; edits made inside that object raise no event here.
Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models
Namespace ViewModels
Public Class JobProcessorExportWordExcelVisioPowerpointPdfBaseConfigurationControlViewModel
	Implements INotifyPropertyChanged

	Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

	Private _Configuration As JobProcessorExportWordExcelVisioPowerpointPdfBase

Public Property Configuration As JobProcessorExportWordExcelVisioPowerpointPdfBase
		Get
			Return _Configuration
		End Get
		Set(value As JobProcessorExportWordExcelVisioPowerpointPdfBase)
			' Object.Equals tolerates Nothing on either side, and an equal assignment returns
			' early without notifying.
			If Object.Equals(_Configuration, value) Then
				Return
			End If
			_Configuration = value
			OnPropertyChanged(New PropertyChangedEventArgs("Configuration"))
		End Set
	End Property

    Public Sub New()
	End Sub

    Public Sub New(model As JobProcessorExportWordExcelVisioPowerpointPdfBase)
		' Goes through the setter, but no handler can be subscribed yet, so the raised event
		' reaches nobody.
		Me.Configuration = model
	End Sub

	Protected Sub OnPropertyChanged(eventArgs As PropertyChangedEventArgs)
		RaiseEvent PropertyChanged(Me, eventArgs)
	End Sub
End Class
End Namespace
