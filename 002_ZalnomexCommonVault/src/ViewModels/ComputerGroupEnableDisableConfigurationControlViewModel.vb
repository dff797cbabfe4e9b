Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels
	''' <summary>
	''' Lets the user tick the computer groups something is enabled for; the ids of the ticked
	''' groups are kept in <see cref="EnabledComputerGroupIds"/>.
	''' </summary>
	Public Class ComputerGroupEnableDisableConfigurationControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Private _computerGroups As New ObservableCollection(Of ComputerGroupBase)
		''' <summary>
		''' The offered groups; each is ticked when its id is enabled.
		''' </summary>
		Public Property ComputerGroups As ObservableCollection(Of ComputerGroupBase)
			Get
				Return _computerGroups
			End Get
			Set(value As ObservableCollection(Of ComputerGroupBase))
				_computerGroups = If(value, New ObservableCollection(Of ComputerGroupBase))
				UpdateIsChecked()
			End Set
		End Property

		Private _enabledComputerGroupIds As New ObservableCollection(Of String)
		Public Property EnabledComputerGroupIds As ObservableCollection(Of String)
			Get
				Return _enabledComputerGroupIds
			End Get
			Set(value As ObservableCollection(Of String))
				_enabledComputerGroupIds = If(value, New ObservableCollection(Of String))
				UpdateIsChecked()
			End Set
		End Property

		Private Sub UpdateIsChecked()
			For Each group In ComputerGroups
				group.IsChecked = EnabledComputerGroupIds.Contains(group.Id)
			Next
		End Sub

		Private _toggleComputerGroupCommand As RelayCommand
		''' <summary>
		''' Takes the group whose tick changed and enables or disables its id to match.
		''' </summary>
		Public ReadOnly Property ToggleComputerGroupCommand As RelayCommand
			Get
				Return If(_toggleComputerGroupCommand, ProcessService.AssignCommand(_toggleComputerGroupCommand, New RelayCommand(AddressOf ToggleComputerGroup)))
			End Get
		End Property

		Private Sub ToggleComputerGroup(parameter As Object)
			Dim group = TryCast(parameter, ComputerGroupBase)
			If group Is Nothing Then Return

			If group.IsChecked Then
				If Not EnabledComputerGroupIds.Contains(group.Id) Then EnabledComputerGroupIds.Add(group.Id)
			Else
				EnabledComputerGroupIds.Remove(group.Id)
			End If
		End Sub

	End Class
End Namespace
