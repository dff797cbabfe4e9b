' Keeps a set of tabs that share one selected Vault entity, and fills the selected tab with the
' entity's drawings and dependencies that meet that tab's condition lists. Changing the entity
' clears every tab and reloads only the selected one. Switching tabs loads a tab only when its
' browser is still empty, so each tab is filled when first shown and keeps its content until the
' entity changes. A shared event is raised before and after each load. Tabs with a custom
' configuration get only those two events.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Currency.Properties
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services.VaultExplorer
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels

Public Class UsesFilterTabFileControlViewModel
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Shared, so one handler receives loads from every instance; the first argument identifies
    ''' which control view model is loading.
    ''' </summary>
    Public Shared Event OnLoadEntities(selectedTab As UsesFilterTabFileControlViewModel, beforeOrAfter As BeforeOrAfter)

#Region "Properties"

#Region "CollectionProperties"

    ''' <summary>
    ''' List of tabs all tabs use the same toolbar.
    ''' </summary>
    ''' <value>
    ''' A list of tabs where each tab contains an explorer control.
    ''' </value>
    Public Property Tabs As ObservableCollection(Of UsesFilterTabFileViewModel)

#End Region 'CollectionProperties

#Region "SelectionProperties"

    ''' <summary>
    ''' The selected tab.
    ''' </summary>
    Public Property _selectedTab As UsesFilterTabFileViewModel

    ''' <summary>
    ''' The currently selected tab.
    ''' </summary>
    ''' <value>
    ''' The selected tab in the control.
    ''' </value>
    Public Property SelectedTab As UsesFilterTabFileViewModel
        Get
            Return _selectedTab
        End Get
        Set
            ' Reassigning the current tab does nothing, so reselecting a tab never triggers a
            ' reload.
            If Equals(SelectedTab, Value) Then Return
            _selectedTab = Value

            ' A tab that already has content keeps it until ResetEntities clears it, which avoids
            ' repeated Vault queries when switching back and forth.
            If _selectedTab IsNot Nothing AndAlso Not _selectedTab.VaultBrowser.NavigationModel.Content.Any() Then

                LoadEntities()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The selected entity.
    ''' </summary>
    Private Property _selectedEntity As IEntity

    ''' <summary>
    ''' The currently selected vault entity.
    ''' </summary>
    ''' <value>
    ''' The selected entity.
    ''' </value>
    Public Property SelectedEntity As IEntity
        Get
            Return _selectedEntity
        End Get
        Set
            If (Equals(SelectedEntity, Value)) Then Return
            _selectedEntity = Value

            ' A new entity makes every tab's content stale, so all tabs are cleared before the
            ' reload.
            ResetEntities()
        End Set
    End Property

#End Region 'SelectionProperties

#Region "ModelProperties"

    ''' <summary>
    ''' Clears every tab but LoadEntities refills only SelectedTab; the other tabs stay empty until
    ''' selected, when the SelectedTab setter finds them empty and loads them.
    ''' </summary>
    Public Sub ResetEntities()
        For Each tab As UsesFilterTabFileViewModel In Tabs
            tab.VaultBrowser.ClearEntities()
        Next

        LoadEntities()
    End Sub

    Private Property _fileRelations As FileRelations

    Public ReadOnly Property FileRelations As FileRelations
        Get
            ' Rebuilt only when the cached relations belong to another iteration: a cached TopFile
            ' iteration 41 with a selected iteration 42 creates a new FileRelations, while 42 with
            ' 42 reuses it. Reading this needs SelectedEntity set, which LoadEntities checks
            ' first.
            If _fileRelations Is Nothing OrElse _fileRelations.TopFile.EntityIterationId <> SelectedEntity.EntityIterationId Then _
                _fileRelations = New FileRelations(SelectedEntity)
            Return _fileRelations
        End Get
    End Property

#End Region 'ModelProperties

#End Region 'Properties

#Region "Constructors"

    Public Sub New(mainControl As UsesFilterTabFileControl)
        Tabs = New ObservableCollection(Of UsesFilterTabFileViewModel)()
    End Sub

#End Region 'Constructors

#Region "Methods"

    Public Sub LoadEntities()
        ' Without both a tab and an entity nothing is loaded and neither event is raised.
        If (SelectedTab Is Nothing) OrElse (SelectedEntity Is Nothing) Then Return

        RaiseEvent OnLoadEntities(Me, BeforeOrAfter.Before)

        If (Not SelectedTab.Configuration.IsCustom) Then
            ' Drawings and dependencies are merged into one array and checked against the tab's
            ' condition lists; only the entities that meet them reach the tab.
            Dim validEntities As IEnumerable(Of IEntity) = VaultService.Instance.ValidateConditions(FileRelations.Drawings.Concat(FileRelations.Dependencies).ToArray(), _selectedTab.Configuration.ConditionLists).ToConditionMetEntities()

            SelectedTab.LoadEntities(validEntities)
        End If

        RaiseEvent OnLoadEntities(Me, BeforeOrAfter.After)
    End Sub

#End Region 'Methods

#Region "PropertyChangedPublicImplement"

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region 'PropertyChangedPublicImplement

End Class

End Namespace
