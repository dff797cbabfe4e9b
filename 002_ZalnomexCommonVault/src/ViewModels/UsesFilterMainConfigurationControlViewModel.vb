' Manages an editable, ordered list of uses-filter menu containers and keeps a child configuration
' control showing the filters of the selected container. The add, remove and move commands change
' UsesFilterMenuContainers and then reassign SelectedUsesFilterMenuContainer. That setter is the
' one place that seeds default entity classes and pushes the container's UsesFilters into
' MainControl.UsesFilterConfigurationControl.ViewModel. Each command is created on first read and
' kept in a private field.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports PropertyChanged
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Extensions
Imports Zalnomex.Common.ExtensionMethods
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Views.Controls
Imports Zalnomex.Common.Vault.Views.Dialogs

Namespace ViewModels
    Public Class UsesFilterMainConfigurationControlViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Owning control; the selection setter reaches through it to the child
        ''' UsesFilterConfigurationControl's view model, so it must be set before any container is
        ''' selected, which the constructor ensures.
        ''' </summary>
        Public Property MainControl As UsesFilterMainConfigurationControl

        Public Sub New(mainControl As UsesFilterMainConfigurationControl)
            Me.MainControl = mainControl
        End Sub

        Private Property _UsesFilterMenuContainers As ObservableCollection(Of UsesFilterMenuContainer)
        Public Property UsesFilterMenuContainers As ObservableCollection(Of UsesFilterMenuContainer)
            Get

                ' Creates an empty collection on first read so the getter never returns Nothing,
                ' letting AddUsesFilterMenuContainer add without a null check.
                If _UsesFilterMenuContainers Is Nothing Then
                    _UsesFilterMenuContainers = New ObservableCollection(Of UsesFilterMenuContainer)

                End If

                Return _UsesFilterMenuContainers
            End Get

            Set(ByVal oValue As ObservableCollection(Of UsesFilterMenuContainer))

                ' Compares through the getter, so a missing collection is first created empty and
                ' then compared; assigning the instance already held does nothing.
                If Object.Equals(UsesFilterMenuContainers, oValue) Then Exit Property

                _UsesFilterMenuContainers = oValue

            End Set
        End Property

        Private Property _selectedUsesFilterMenuContainer As UsesFilterMenuContainer
        Public Property SelectedUsesFilterMenuContainer As UsesFilterMenuContainer

            Get
                Return _selectedUsesFilterMenuContainer
            End Get

            Set(ByVal oValue As UsesFilterMenuContainer)

                ' Reselecting the same container returns early, so entity-class seeding and the
                ' child refresh run only when the selection actually changes.
                If Object.Equals(_selectedUsesFilterMenuContainer, oValue) Then Exit Property

                _selectedUsesFilterMenuContainer = oValue
                ' Setting Nothing clears the child control so it no longer shows a removed group.
                If _selectedUsesFilterMenuContainer IsNot Nothing Then
                    ' Ensures every selected container carries the FILE entity class; the Any
                    ' check keeps repeated selections from adding duplicates.
                    If Not _selectedUsesFilterMenuContainer.EntityClasses.Any(Function(x) x.ClassId = "FILE") Then
                        _selectedUsesFilterMenuContainer.EntityClasses.Add(New EntityClass("FILE"))
                    End If
                    ' ITEM is added only when VaultService reports a Professional edition, so on
                    ' other editions a container gets FILE alone.
                    If VaultService.Instance.IsProfessional Then
                        If Not _selectedUsesFilterMenuContainer.EntityClasses.Any(Function(x) x.ClassId = "ITEM") Then
                            _selectedUsesFilterMenuContainer.EntityClasses.Add(New EntityClass("ITEM"))
                        End If
                    End If
                    ' The filter list is assigned before the selected filter so the selection
                    ' refers to an item of the new list; FirstOrDefault yields Nothing when the
                    ' container has no filters.
                    MainControl.UsesFilterConfigurationControl.ViewModel.UsesFilters = _selectedUsesFilterMenuContainer.UsesFilters
                    MainControl.UsesFilterConfigurationControl.ViewModel.SelectedUsesFilter = _selectedUsesFilterMenuContainer.UsesFilters.FirstOrDefault()
                Else
                    ' Selection is cleared before the list is replaced by an empty collection, so
                    ' the child never holds a selected filter that is outside its list.
                    MainControl.UsesFilterConfigurationControl.ViewModel.SelectedUsesFilter = Nothing
                    MainControl.UsesFilterConfigurationControl.ViewModel.UsesFilters = New ObservableCollection(Of Object)
                End If

            End Set
        End Property

        Private _addUsesFilterMenuContainerCommand As RelayCommand
        ''' <summary>
        ''' The PropertyChanged library's DependsOn raises change notification for this command
        ''' whenever UsesFilterMenuContainers changes.
        ''' </summary>
        <DependsOn(NameOf(UsesFilterMenuContainers))>
        Public ReadOnly Property AddUsesFilterMenuContainerCommand As RelayCommand
            Get
                ' Returns the cached command when present; otherwise ProcessService.AssignCommand
                ' receives the field and a new RelayCommand wrapping the action, and its result is
                ' returned.
                Return If(_addUsesFilterMenuContainerCommand, ProcessService.AssignCommand(_addUsesFilterMenuContainerCommand, New RelayCommand(Sub() AddUsesFilterMenuContainer())))
            End Get
        End Property

        Private Sub AddUsesFilterMenuContainer()

            ' Only an Ok result adds a container, named with the text in Item2; any other result
            ' leaves the list unchanged.
            Dim response = DialogService.GetStringFromUser("Enter name", Nothing)
            If response.Item1 = DialogResult.Ok Then

                UsesFilterMenuContainers.Add(New UsesFilterMenuContainer(response.Item2))
                ' Selecting the new last item runs the selection setter, which seeds its FILE (and
                ' ITEM) classes and shows its empty filter list.
                SelectedUsesFilterMenuContainer = UsesFilterMenuContainers.Last
            End If
        End Sub

        Private _removeUsesFilterMenuContainerCommand As RelayCommand
        ''' <summary>
        ''' Listing both properties refreshes this command when either the collection or the
        ''' selection is reassigned.
        ''' </summary>
        <DependsOn(NameOf(UsesFilterMenuContainers), NameOf(SelectedUsesFilterMenuContainer))>
        Public ReadOnly Property RemoveUsesFilterMenuContainerCommand As RelayCommand
            Get
                Return If(_removeUsesFilterMenuContainerCommand, ProcessService.AssignCommand(_removeUsesFilterMenuContainerCommand, New RelayCommand(Sub() RemoveUsesFilterMenuContainer())))
            End Get
        End Property

        Private Sub RemoveUsesFilterMenuContainer()
            If SelectedUsesFilterMenuContainer IsNot Nothing Then
                UsesFilterMenuContainers.Remove(SelectedUsesFilterMenuContainer)
                ' Falls back to the first remaining container: with A, B, C and B removed, A
                ' becomes selected; removing the only container yields Nothing, which empties the
                ' child control.
                SelectedUsesFilterMenuContainer = UsesFilterMenuContainers.FirstOrDefault()
            End If

        End Sub
        Private _moveUsesFilterMenuContainerUpCommand As RelayCommand
        <DependsOn(NameOf(UsesFilterMenuContainers), NameOf(SelectedUsesFilterMenuContainer))>
        Public ReadOnly Property MoveUsesFilterMenuContainerUpCommand As RelayCommand
            Get
                Return If(_moveUsesFilterMenuContainerUpCommand, ProcessService.AssignCommand(_moveUsesFilterMenuContainerUpCommand, New RelayCommand(Sub() MoveUsesFilterMenuContainerUp())))
            End Get
        End Property

        Private Sub MoveUsesFilterMenuContainerUp()
            ' Passes the current selection and the list to CollectionService;
            ' SelectedUsesFilterMenuContainer itself is not reassigned here.
            CollectionService.MoveUp(SelectedUsesFilterMenuContainer, UsesFilterMenuContainers)
        End Sub

        Private _moveUsesFilterMenuContainerDownCommand As RelayCommand
        <DependsOn(NameOf(UsesFilterMenuContainers), NameOf(SelectedUsesFilterMenuContainer))>
        Public ReadOnly Property MoveUsesFilterMenuContainerDownCommand As RelayCommand
            Get
                Return If(_moveUsesFilterMenuContainerDownCommand, ProcessService.AssignCommand(_moveUsesFilterMenuContainerDownCommand, New RelayCommand(Sub() MoveUsesFilterMenuContainerDown())))
            End Get
        End Property

        Private Sub MoveUsesFilterMenuContainerDown()
            ' Mirrors the up move, handing the same selection and list to
            ' CollectionService.MoveDown.
            CollectionService.MoveDown(SelectedUsesFilterMenuContainer, UsesFilterMenuContainers)
        End Sub

    End Class

End Namespace
