Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels
	''' <summary>
	''' Edits computers and computer groups; a group lists its members by computer id. Works like
	''' <see cref="UserGroupConfigurationControlViewModel"/> does for users.
	''' </summary>
	Public Class ComputerGroupConfigurationControlViewModel
		Implements INotifyPropertyChanged

		''' <summary>
		''' PropertyChanged is declared for the INotifyPropertyChanged contract, and the collections
		''' below are ObservableCollections, so the views follow added and removed items through the
		''' collections' own change notifications.
		''' </summary>
		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Properties"
		''' <summary>
		''' Items are typed as Object; the code reads them as ComputerGroupBase through OfType or
		''' DirectCast, and RemoveComputer's loop only visits items of that type.
		''' </summary>
		Public Property ComputerGroups As New ObservableCollection(Of Object)

		''' <summary>
		''' SelectedComputerGroup resolves a group's member ids against this pool; an id with no
		''' computer here is not shown among the members.
		''' </summary>
		Public Property Computers As New ObservableCollection(Of Object)

		''' <summary>
		''' The computers of the selected group.
		''' </summary>
		Public Property ComputerMembers As New ObservableCollection(Of Object)

		''' <summary>
		''' Holds the controls built by ConfigurationService.ToCommonConfigurationControls for the
		''' selected group; each selection change rebuilds it.
		''' </summary>
		Public Property ComputerGroupControls As New ObservableCollection(Of Object)

		Public Property ComputerControls As New ObservableCollection(Of Object)

		''' <summary>
		''' Backing field; the setter below rebuilds ComputerGroupControls and ComputerMembers from
		''' the new group.
		''' </summary>
		Private _selectedComputerGroup As ComputerGroupBase
		Public Property SelectedComputerGroup As ComputerGroupBase
			Get
				Return _selectedComputerGroup
			End Get
			Set(value As ComputerGroupBase)
				' Assigning the group that is already selected returns early, so both lists keep
				' their current contents.
				If Equals(_selectedComputerGroup, value) Then Return

				_selectedComputerGroup = value
				' The lists are cleared before the Nothing check, so deselecting leaves them
				' empty.
				ComputerGroupControls.Clear()
				ComputerMembers.Clear()
				If value Is Nothing Then Return
				For Each control In Services.ConfigurationService.ToCommonConfigurationControls(value)
					ComputerGroupControls.Add(control)
				Next
				' Members appear in the order of the group's id list, not the order of Computers.
				' Example: ids "c","a","x" with Computers holding a and c gives c, a, and x is
				' skipped. A repeated id adds its computer twice.
				For Each id In value.ComputerMemberIds
					' If two computers share an id, the first one in Computers is taken.
					Dim computer = Computers.OfType(Of ComputerBase)().FirstOrDefault(Function(x) x.Id = id)
					If computer IsNot Nothing Then ComputerMembers.Add(computer)
				Next
			End Set
		End Property

		''' <summary>
		''' Backing field for the selected computer, whose controls fill ComputerControls.
		''' </summary>
		Private _selectedComputer As ComputerBase
		Public Property SelectedComputer As ComputerBase
			Get
				Return _selectedComputer
			End Get
			Set(value As ComputerBase)
				' The same selection returns early; a different one, including Nothing, first
				' clears ComputerControls.
				If Equals(_selectedComputer, value) Then Return

				_selectedComputer = value
				ComputerControls.Clear()
				If value Is Nothing Then Return
				For Each control In Services.ConfigurationService.ToCommonConfigurationControls(value)
					ComputerControls.Add(control)
				Next
			End Set
		End Property

		''' <summary>
		''' The member picked in the group's member list; RemoveComputerFromGroup acts on it.
		''' </summary>
		Public Property SelectedComputerMember As ComputerBase
#End Region

#Region "Commands"
		Private _addComputerGroupCommand As RelayCommand
		Public ReadOnly Property AddComputerGroupCommand As RelayCommand
			Get
				' When the field is still Nothing, ProcessService.AssignCommand is handed the
				' field and a new command, and its result is returned. The other command
				' properties follow the same pattern.
				Return If(_addComputerGroupCommand, ProcessService.AssignCommand(_addComputerGroupCommand, New RelayCommand(AddressOf AddComputerGroup)))
			End Get
		End Property

		Private Sub AddComputerGroup()
			Dim answer = DialogService.GetStringFromUser("Enter name", Nothing)
			' Any result other than OK, such as a cancel, adds nothing.
			If answer.result <> DialogResult.OK Then Return

			ComputerGroups.Add(New ComputerGroupBase(answer.input))
			' The new group is last, so selecting it fills its controls, and its member list
			' starts from its own ids.
			SelectedComputerGroup = DirectCast(ComputerGroups.Last(), ComputerGroupBase)
		End Sub

		Private _removeComputerGroupCommand As RelayCommand
		Public ReadOnly Property RemoveComputerGroupCommand As RelayCommand
			Get
				Return If(_removeComputerGroupCommand, ProcessService.AssignCommand(_removeComputerGroupCommand, New RelayCommand(AddressOf RemoveComputerGroup)))
			End Get
		End Property

		Private Sub RemoveComputerGroup()
			If SelectedComputerGroup Is Nothing Then Return

			' Setting the selection to Nothing afterwards empties the group controls and the
			' member list.
			ComputerGroups.Remove(SelectedComputerGroup)
			SelectedComputerGroup = Nothing
		End Sub

		Private _moveComputerGroupUpCommand As RelayCommand
		Public ReadOnly Property MoveComputerGroupUpCommand As RelayCommand
			Get
				' Passes the selected group and the group list, typed as Object, to
				' CollectionService.MoveUp; MoveDown below does the same.
				Return If(_moveComputerGroupUpCommand, ProcessService.AssignCommand(_moveComputerGroupUpCommand, New RelayCommand(Sub() CollectionService.MoveUp(Of Object)(SelectedComputerGroup, ComputerGroups))))
			End Get
		End Property

		Private _moveComputerGroupDownCommand As RelayCommand
		Public ReadOnly Property MoveComputerGroupDownCommand As RelayCommand
			Get
				Return If(_moveComputerGroupDownCommand, ProcessService.AssignCommand(_moveComputerGroupDownCommand, New RelayCommand(Sub() CollectionService.MoveDown(Of Object)(SelectedComputerGroup, ComputerGroups))))
			End Get
		End Property

		Private _addComputerCommand As RelayCommand
		Public ReadOnly Property AddComputerCommand As RelayCommand
			Get
				Return If(_addComputerCommand, ProcessService.AssignCommand(_addComputerCommand, New RelayCommand(AddressOf AddComputer)))
			End Get
		End Property

		''' <summary>
		''' The name is the computer's name as the machine reports it.
		''' </summary>
		Private Sub AddComputer()
			Dim answer = DialogService.GetStringFromUser("Enter computer name", Nothing)
			If answer.result <> DialogResult.OK Then Return

			Computers.Add(New ComputerBase(answer.input))
			' Selecting the new computer fills ComputerControls for it.
			SelectedComputer = DirectCast(Computers.Last(), ComputerBase)
		End Sub

		Private _removeComputerCommand As RelayCommand
		Public ReadOnly Property RemoveComputerCommand As RelayCommand
			Get
				Return If(_removeComputerCommand, ProcessService.AssignCommand(_removeComputerCommand, New RelayCommand(AddressOf RemoveComputer)))
			End Get
		End Property

		''' <summary>
		''' Removes the computer and its membership in every group.
		''' </summary>
		Private Sub RemoveComputer()
			' The selection is copied to a local first, because the last step clears
			' SelectedComputer.
			Dim computer = SelectedComputer
			If computer Is Nothing Then Return

			' The id is stripped from every group, not only the selected one, so no group keeps an
			' id that no longer resolves to a computer.
			For Each group In ComputerGroups.OfType(Of ComputerGroupBase)()
				group.ComputerMemberIds.Remove(computer.Id)
			Next
			' ComputerMembers only reflects the selected group, so the computer is removed from
			' that view directly.
			ComputerMembers.Remove(computer)
			Computers.Remove(computer)
			SelectedComputer = Nothing
		End Sub

		Private _addComputerToGroupCommand As RelayCommand
		Public ReadOnly Property AddComputerToGroupCommand As RelayCommand
			Get
				Return If(_addComputerToGroupCommand, ProcessService.AssignCommand(_addComputerToGroupCommand, New RelayCommand(AddressOf AddComputerToGroup)))
			End Get
		End Property

		Private Sub AddComputerToGroup()
			' Needs both a computer and a group; an id that is already a member returns early, so
			' a computer joins a group at most once through this command.
			If SelectedComputer Is Nothing OrElse SelectedComputerGroup Is Nothing OrElse SelectedComputerGroup.ComputerMemberIds.Contains(SelectedComputer.Id) Then Return

			' The id list and the member view are updated together, so the view matches the group
			' without a rebuild.
			SelectedComputerGroup.ComputerMemberIds.Add(SelectedComputer.Id)
			ComputerMembers.Add(SelectedComputer)
		End Sub

		Private _removeComputerFromGroupCommand As RelayCommand
		Public ReadOnly Property RemoveComputerFromGroupCommand As RelayCommand
			Get
				Return If(_removeComputerFromGroupCommand, ProcessService.AssignCommand(_removeComputerFromGroupCommand, New RelayCommand(AddressOf RemoveComputerFromGroup)))
			End Get
		End Property

		Private Sub RemoveComputerFromGroup()
			If SelectedComputerGroup Is Nothing OrElse SelectedComputerMember Is Nothing Then Return

			' Removes the id from the stored list and the computer from the view.
			SelectedComputerGroup.ComputerMemberIds.Remove(SelectedComputerMember.Id)
			ComputerMembers.Remove(SelectedComputerMember)
		End Sub
#End Region

	End Class
End Namespace
