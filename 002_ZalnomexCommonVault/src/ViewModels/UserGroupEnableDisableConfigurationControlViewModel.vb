Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels

	''' <summary>
	''' Lists user groups with a check box each: a checked group is one whose id is in
	''' EnabledUserGroupIds. Ticking or clearing a box adds or removes that id.
	''' </summary>
	Public Class UserGroupEnableDisableConfigurationControlViewModel
		Implements INotifyPropertyChanged

		''' <summary>
		''' PropertyChanged.Fody weaves the raising of this event into the property setters.
		''' </summary>
		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Private Property _userGroups As New ObservableCollection(Of UserGroupBase)

		Public Property UserGroups As ObservableCollection(Of UserGroupBase)
			Get
				Return _userGroups
			End Get
			Set(value As ObservableCollection(Of UserGroupBase))
				_userGroups = If(value, New ObservableCollection(Of UserGroupBase))
				MarkEnabledUserGroups()
			End Set
		End Property

		Private Property _enabledUserGroupIds As New ObservableCollection(Of String)

		''' <summary>
		''' The ids of the enabled groups; the edited configuration's own list, changed in place.
		''' </summary>
		Public Property EnabledUserGroupIds As ObservableCollection(Of String)
			Get
				Return _enabledUserGroupIds
			End Get
			Set(value As ObservableCollection(Of String))
				_enabledUserGroupIds = If(value, New ObservableCollection(Of String))
				MarkEnabledUserGroups()
			End Set
		End Property

		Public Sub New()
		End Sub

		''' <summary>
		''' Checks exactly the groups whose id is enabled.
		''' </summary>
		Private Sub MarkEnabledUserGroups()
			For Each userGroup In UserGroups
				userGroup.IsChecked = EnabledUserGroupIds.Contains(userGroup.Id)
			Next
		End Sub

		Private _userGroupCheckedChangedCommand As RelayCommand

		''' <summary>
		''' Run by a group's check box with that group as parameter, after its IsChecked changed.
		''' </summary>
		Public ReadOnly Property UserGroupCheckedChangedCommand As RelayCommand
			Get
				Return If(_userGroupCheckedChangedCommand, ProcessService.AssignCommand(_userGroupCheckedChangedCommand, New RelayCommand(AddressOf UserGroupCheckedChanged)))
			End Get
		End Property

		Private Sub UserGroupCheckedChanged(parameter As Object)
			Dim userGroup = TryCast(parameter, UserGroupBase)
			If userGroup Is Nothing Then Return
			If userGroup.IsChecked Then
				If Not EnabledUserGroupIds.Contains(userGroup.Id) Then EnabledUserGroupIds.Add(userGroup.Id)
			Else
				EnabledUserGroupIds.Remove(userGroup.Id)
			End If
		End Sub

	End Class

End Namespace
