' Backs a user and group editor by holding lists of users and groups, tracking the selected user,
' group and group member, and refilling the matching control list whenever one of those selections
' changes. RelayCommand properties add, remove and reorder groups, add and remove users, and link
' users to groups. Membership is stored as ids on each group, while UserMembers shows those ids as
' the matching entries from Users, so the commands update both together. Users must be filled
' before a group is selected, because the member list is built by looking each id up in Users at
' that moment.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services

Namespace ViewModels

    Public Class UserGroupConfigurationControlViewModel
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Holds the Users entries whose ids are in the selected group's UserMemberIds, in the
        ''' order of those ids.
        ''' </summary>
        Public Property UserMembers As ObservableCollection(Of Object) = New ObservableCollection(Of Object)
        Public Property UserGroupControls As ObservableCollection(Of Object) = New ObservableCollection(Of Object)
        Public Property UserControls As ObservableCollection(Of Object) = New ObservableCollection(Of Object)
        Public Property UserMemberControls As ObservableCollection(Of Object) = New ObservableCollection(Of Object)
        Public Property UserGroups As ObservableCollection(Of Object) = New ObservableCollection(Of Object)
        Public Property _selectedUserGroup As UserGroupBase
        ''' <summary>
        ''' Setting a group rebuilds its control list and member list from scratch. Setting the
        ''' current value again changes nothing, and setting Nothing leaves both lists empty.
        ''' </summary>
        Public Property SelectedUserGroup As UserGroupBase
            Get
                Return _selectedUserGroup
            End Get
            Set
                If Equals(SelectedUserGroup, Value) Then Return
                _selectedUserGroup = Value

                UserGroupControls.Clear()
                UserMembers.Clear()
                If _selectedUserGroup Is Nothing Then Exit Property

                For Each obj In Services.ConfigurationService.ToCommonConfigurationControls(_selectedUserGroup)
                    UserGroupControls.Add(obj)
                Next

                ' Ids with no matching user are skipped; for example, ids 3 and 7 with only user 3
                ' in Users give one member. Because Users holds Object, the id member is read by
                ' late binding.
                For Each id In _selectedUserGroup.UserMemberIds
                    Dim user = Users.FirstOrDefault(Function(x) x.id = id)
                    If user IsNot Nothing Then UserMembers.Add(user)
                Next
            End Set
        End Property
        Public Property Users As ObservableCollection(Of Object) = New ObservableCollection(Of Object)
        Public Property _selectedUser As UserBase
        ''' <summary>
        ''' Drives UserControls only; unlike the group setter it leaves membership lists untouched.
        ''' </summary>
        Public Property SelectedUser As UserBase
            Get
                Return _selectedUser
            End Get
            Set
                If Equals(SelectedUser, Value) Then Return
                _selectedUser = Value
                UserControls.Clear()
                If _selectedUser Is Nothing Then Exit Property
                For Each obj In Services.ConfigurationService.ToCommonConfigurationControls(_selectedUser)
                    UserControls.Add(obj)
                Next
            End Set
        End Property
        Private Property _selectedUserMember As UserBase
        ''' <summary>
        ''' The user picked from the group's member list, which RemoveUserFromGroup acts on.
        ''' </summary>
        Public Property SelectedUserMember As UserBase
            Get
                Return _selectedUserMember
            End Get
            Set
                If Equals(SelectedUserMember, Value) Then Return
                _selectedUserMember = Value
                UserMemberControls.Clear()
                If _selectedUserMember Is Nothing Then Exit Property
                For Each obj In Services.ConfigurationService.ToCommonConfigurationControls(_selectedUserMember)
                    UserMemberControls.Add(obj)
                Next
            End Set
        End Property

        Private _addUserGroupCommand As RelayCommand
        ''' <summary>
        ''' Once the field is set it is returned as is; otherwise a new RelayCommand and the field
        ''' are passed to ProcessService.AssignCommand, whose result is returned. The other command
        ''' properties follow the same pattern.
        ''' </summary>
        Public ReadOnly Property AddUserGroupCommand As RelayCommand
            Get
                Return If(_addUserGroupCommand, ProcessService.AssignCommand(_addUserGroupCommand, New RelayCommand(AddressOf AddUserGroup)))
            End Get
        End Property

        Private Sub AddUserGroup()
            ' Item1 carries the DialogResult and Item2 the entered text; any result other than OK
            ' leaves the lists unchanged.
            Dim res = DialogService.GetStringFromUser("Enter name", Nothing)
            If res.Item1 <> DialogResult.OK Then Exit Sub
            UserGroups.Add(New UserGroupBase(res.Item2))
            ' Selecting the new group at once fills its control list and empties the member list.
            SelectedUserGroup = UserGroups.Last
        End Sub

        Private _removeUserGroupCommand As RelayCommand
        Public ReadOnly Property RemoveUserGroupCommand As RelayCommand
            Get
                Return If(_removeUserGroupCommand, ProcessService.AssignCommand(_removeUserGroupCommand, New RelayCommand(AddressOf RemoveUserGroup)))
            End Get
        End Property

        Private Sub RemoveUserGroup()
            If SelectedUserGroup Is Nothing Then Exit Sub
            UserGroups.Remove(SelectedUserGroup)
        End Sub

        Private _addUserToGroupCommand As RelayCommand
        Public ReadOnly Property AddUserToGroupCommand As RelayCommand
            Get
                Return If(_addUserToGroupCommand, ProcessService.AssignCommand(_addUserToGroupCommand, New RelayCommand(AddressOf AddUserToGroup)))
            End Get
        End Property

        Private Sub AddUserToGroup()
            ' Needs both a user and a group, and skips an id the group already holds, so no id is
            ' listed twice.
            If SelectedUser Is Nothing OrElse SelectedUserGroup Is Nothing OrElse SelectedUserGroup.UserMemberIds.Any(Function(x) x = SelectedUser.Id) Then Exit Sub
            SelectedUserGroup.UserMemberIds.Add(SelectedUser.Id)
            ' The id list and UserMembers are changed in step, so the shown members match the
            ' stored ids without reselecting the group.
            UserMembers.Add(Users.FirstOrDefault(Function(x) x.id = SelectedUser.Id))
        End Sub

        Private _removeUserFromGroupCommand As RelayCommand
        Public ReadOnly Property RemoveUserFromGroupCommand As RelayCommand
            Get
                Return If(_removeUserFromGroupCommand, ProcessService.AssignCommand(_removeUserFromGroupCommand, New RelayCommand(AddressOf RemoveUserFromGroup)))
            End Get
        End Property

        Private Sub RemoveUserFromGroup()
            If SelectedUserGroup Is Nothing OrElse SelectedUserMember Is Nothing Then Exit Sub
            ' The id leaves the group first, then the matching Users entry leaves the shown member
            ' list.
            SelectedUserGroup.UserMemberIds.Remove(SelectedUserMember.Id)
            UserMembers.Remove(Users.FirstOrDefault(Function(x) x.id = SelectedUserMember.Id))
        End Sub

        Private _addUserToUsersCommand As RelayCommand
        Public ReadOnly Property AddUserToUsersCommand As RelayCommand
            Get
                Return If(_addUserToUsersCommand, ProcessService.AssignCommand(_addUserToUsersCommand, New RelayCommand(AddressOf AddUserToUsers)))
            End Get
        End Property

        Private Sub AddUserToUsers()
            Dim res = DialogService.GetStringFromUser("Enter name", Nothing)
            If res.Item1 <> DialogResult.OK Then Exit Sub
            Users.Add(New UserBase(res.Item2))
            ' Selecting the new user at once fills UserControls with its controls.
            SelectedUser = Users.Last
        End Sub

        Private _removeUserFromUsersCommand As RelayCommand
        Public ReadOnly Property RemoveUserFromUsersCommand As RelayCommand
            Get
                Return If(_removeUserFromUsersCommand, ProcessService.AssignCommand(_removeUserFromUsersCommand, New RelayCommand(AddressOf RemoveUserFromUsers)))
            End Get
        End Property

        Private Sub RemoveUserFromUsers()
            If SelectedUser Is Nothing Then Exit Sub
            ' Every group is scanned, not just the selected one, so no group keeps the id of a
            ' user who no longer exists; each item is cast to UserGroupBase.
            For Each grp As UserGroupBase In UserGroups
                Dim id = grp.UserMemberIds.FirstOrDefault(Function(x) x = SelectedUser.Id)
                If id IsNot Nothing Then grp.UserMemberIds.Remove(id)
            Next
            ' UserMembers is cleared of the user as well; an ObservableCollection ignores removal
            ' of an item it does not contain.
            UserMembers.Remove(SelectedUser)
            Users.Remove(SelectedUser)
        End Sub

        Private _moveUserGroupUpCommand As RelayCommand
        Public ReadOnly Property MoveUserGroupUpCommand As RelayCommand
            Get
                Return If(_moveUserGroupUpCommand, ProcessService.AssignCommand(_moveUserGroupUpCommand, New RelayCommand(AddressOf MoveUserGroupUp)))
            End Get
        End Property

        Private Sub MoveUserGroupUp()
            If SelectedUserGroup Is Nothing Then Exit Sub
            ' Reordering is done in place on UserGroups by CollectionService, with the group to
            ' move passed first.
            CollectionService.MoveUp(SelectedUserGroup, UserGroups)
        End Sub

        Private _moveUserGroupDownCommand As RelayCommand
        Public ReadOnly Property MoveUserGroupDownCommand As RelayCommand
            Get
                Return If(_moveUserGroupDownCommand, ProcessService.AssignCommand(_moveUserGroupDownCommand, New RelayCommand(AddressOf MoveUserGroupDown)))
            End Get
        End Property

        Private Sub MoveUserGroupDown()
            If SelectedUserGroup Is Nothing Then Exit Sub
            CollectionService.MoveDown(SelectedUserGroup, UserGroups)
        End Sub


        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    End Class

End Namespace
