Imports System.ComponentModel
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
	''' <summary>
	''' Edits the conditions of one condition list: a new condition tests the property picked in
	''' the property combobox.
	''' </summary>
	Public Class ConditionConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Properties"
		''' <summary>
		''' Gives access to the property definition combobox, which AddCondition reads and the
		''' constructor fills.
		''' </summary>
		Public Property MainControl As ConditionConfigurationControl

		''' <summary>
		''' The list whose conditions are shown; Nothing shows none.
		''' </summary>
		Public Property ConditionList As ConditionList

		Public Property SelectedCondition As Condition

		''' <summary>
		''' Every value of Enums.Condition, read once when the instance is built, for the condition
		''' pickers.
		''' </summary>
		Public ReadOnly Property ValidationConditions As Array = [Enum].GetValues(GetType(Enums.Condition))

		''' <summary>
		''' Every AllOrAny value, for choosing how a list combines its conditions.
		''' </summary>
		Public ReadOnly Property ListValidations As Array = [Enum].GetValues(GetType(Zalnomex.Common.Enums.AllOrAny))
#End Region

#Region "Constructor"
		Public Sub New(mainControl As ConditionConfigurationControl)
			' mainControl is used right after this, so it must not be Nothing.
			Me.MainControl = mainControl
			' The property definitions come from the server, so they are loaded only while connected.
			If VaultService.Instance.IsConnected Then mainControl.PropertyDefintionCombobox.ViewModel.LoadAllDefinitions()
		End Sub
#End Region

#Region "Commands"
		Private _addConditionCommand As RelayCommand
		Public ReadOnly Property AddConditionCommand As RelayCommand
			Get
				Return If(_addConditionCommand, ProcessService.AssignCommand(_addConditionCommand, New RelayCommand(AddressOf AddCondition)))
			End Get
		End Property

		Private Sub AddCondition()
			' Read before the checks; without a picked definition there is nothing to test.
			Dim propertyDefinition = MainControl.PropertyDefintionCombobox.ViewModel.SelectedPropertyDefinition
			' Without a list or a picked definition, nothing is added.
			If ConditionList Is Nothing OrElse propertyDefinition Is Nothing Then Return

			ConditionList.Conditions.Add(New Condition() With {.PropertyDefinition = propertyDefinition})
			' The new condition is last in the list and becomes the selection.
			SelectedCondition = ConditionList.Conditions.Last()
		End Sub

		Private _removeConditionCommand As RelayCommand
		Public ReadOnly Property RemoveConditionCommand As RelayCommand
			Get
				Return If(_removeConditionCommand, ProcessService.AssignCommand(_removeConditionCommand, New RelayCommand(AddressOf RemoveCondition)))
			End Get
		End Property

		Private Sub RemoveCondition()
			If ConditionList Is Nothing OrElse SelectedCondition Is Nothing Then Return

			ConditionList.Conditions.Remove(SelectedCondition)
			' The selection falls back to the first remaining condition, or to Nothing when the
			' list is now empty.
			SelectedCondition = ConditionList.Conditions.FirstOrDefault()
		End Sub
#End Region

	End Class
End Namespace
