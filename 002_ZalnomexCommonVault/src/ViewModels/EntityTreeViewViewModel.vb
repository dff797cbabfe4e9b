' Keeps a tree of vault entities for a view and tracks which ones the user has selected or ticked.
' Each Load call adds a root entity and subscribes to its events. EntityCollectionChanged extends
' those subscriptions to sub-entities as they are added, so changes anywhere below a root reach
' EntityPropertyChanged. That handler keeps SelectedEntity and SelectedEntities in step with the
' entities' flags, and CopyName reads SelectedEntity.
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports PropertyChanged
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Utils

Namespace ViewModels

    Public Class EntityTreeViewViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Sub New()
        End Sub

        Sub Load(topEntity As Entity)

            ' Removing each handler before adding it leaves one subscription per event when the
            ' same entity is loaded again, because RemoveHandler of an absent handler does
            ' nothing. The entity is still appended to Entities on every call.
            RemoveHandler topEntity.PropertyChanged, AddressOf EntityPropertyChanged
            RemoveHandler topEntity.SubEntitiesCollectionChanged, AddressOf EntityCollectionChanged
            AddHandler topEntity.PropertyChanged, AddressOf EntityPropertyChanged
            AddHandler topEntity.SubEntitiesCollectionChanged, AddressOf EntityCollectionChanged

            Me.Entities.Add(topEntity)
        End Sub

        Sub Load(topEntity As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity)

            ' Once converted with ToEntity, the entity is subscribed exactly as in the other
            ' overload.
            Dim vaultEntity As Entity = topEntity.ToEntity()

            RemoveHandler vaultEntity.PropertyChanged, AddressOf EntityPropertyChanged
            RemoveHandler vaultEntity.SubEntitiesCollectionChanged, AddressOf EntityCollectionChanged
            AddHandler vaultEntity.PropertyChanged, AddressOf EntityPropertyChanged
            AddHandler vaultEntity.SubEntitiesCollectionChanged, AddressOf EntityCollectionChanged

            Me.Entities.Add(vaultEntity)
        End Sub


        Private Sub EntityCollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)

            ' Only additions are handled, and each new item must be an Entity or the loop's cast
            ' fails. Subscribing to each item's collection event carries tracking down to every
            ' later level.
            If e.NewItems IsNot Nothing Then
                For Each item As Entity In e.NewItems
                    RemoveHandler item.SubEntitiesCollectionChanged, AddressOf EntityCollectionChanged
                    AddHandler item.SubEntitiesCollectionChanged, AddressOf EntityCollectionChanged
                    AddHandler item.PropertyChanged, AddressOf EntityPropertyChanged
                Next
            End If
        End Sub

        Private Sub EntityPropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)

            ' sender is late-bound, so it must expose IsSelected and EntityCheckboxChecked.
            ' Clearing IsSelected leaves SelectedEntity unchanged.
            Select Case e.PropertyName
                Case "IsSelected"
                    If sender.IsSelected Then
                        SelectedEntity = sender
                    End If

                Case "EntityCheckboxChecked"
                    If sender.EntityCheckboxChecked Then
                        SelectedEntities.Add(sender)
                    Else
                        SelectedEntities.Remove(sender)
                    End If
            End Select
        End Sub


#Region "Properties"

        Public Property Entities As New ObjectModel.ObservableCollection(Of Entity)
        Public Property SelectedEntity As Entity
        Public Property SelectedEntities As New ObjectModel.ObservableCollection(Of Entity)


        ''' <summary>
        ''' By default only the type icon is shown.
        ''' </summary>
        Property EntityCheckboxVisible As Boolean = False

        Property CategoryIconVisible As Boolean = False

        Property TypeIconVisible As Boolean = True

        Property StateIconVisible As Boolean = False

#End Region


#Region "Commands"


        Private _copyNameCommand As RelayCommand

        ''' <summary>
        ''' DependsOn makes a change of SelectedEntity also announce CopyNameCommand.
        ''' </summary>
        <DependsOn(NameOf(SelectedEntity))>
        Public ReadOnly Property CopyNameCommand As RelayCommand
            Get
                ' If the field is already set, the cached command is returned. Otherwise the field
                ' and a new RelayCommand go to ProcessService.AssignCommand, and its result is
                ' returned.
                Return If(_copyNameCommand,
                    ProcessService.AssignCommand(_copyNameCommand, New RelayCommand(AddressOf CopyName)))
            End Get
        End Property

        Sub CopyName()
            ' With no selection, the clipboard is left untouched.
            If SelectedEntity IsNot Nothing Then
                System.Windows.Clipboard.SetText(SelectedEntity.Entity.EntityName)
            End If
        End Sub


#End Region


    End Class

End Namespace
