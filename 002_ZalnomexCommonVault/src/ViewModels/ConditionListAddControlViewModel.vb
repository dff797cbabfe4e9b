Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
	''' <summary>
	''' Offers the predefined condition lists to pick one as template for a new list.
	''' </summary>
	Public Class ConditionListAddControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property MainControl As ConditionListAddControl

		Private _conditionLists As ObservableCollection(Of ConditionList)
		''' <summary>
		''' Built on first read from the configuration service's templates.
		''' </summary>
		Public ReadOnly Property ConditionLists As ObservableCollection(Of ConditionList)
			Get
				If _conditionLists Is Nothing Then
					_conditionLists = New ObservableCollection(Of ConditionList)(ConfigurationService.GetNewConditionListsList())
				End If
				Return _conditionLists
			End Get
		End Property

		Public Property SelectedConditionList As ConditionList

		Public Sub New(mainControl As ConditionListAddControl)
			Me.MainControl = mainControl
		End Sub

	End Class
End Namespace
