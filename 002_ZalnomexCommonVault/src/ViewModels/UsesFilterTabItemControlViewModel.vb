' Drives a tabbed view of entities related to one selected Vault entity, with each tab wrapping
' its own vault browser. Selecting a tab whose browser is empty loads it. Changing the entity
' clears every tab and reloads the selected one. Loading collects the BOM files, items and
' attachments of the entity through ItemRelations, removes duplicates by master id, keeps only
' those meeting the tab's condition lists and hands them to the tab. The shared OnLoadEntities
' event is raised before and after each load, and custom tabs receive only these two events.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Vault.Views.Controls
Imports Zalnomex.Common.Vault.Services.VaultExplorer
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Vault.Models.UserConfiguration
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Utils

Namespace ViewModels
Public Class UsesFilterTabItemControlViewModel
    Implements INotifyPropertyChanged

    ' OnLoadEntities event
    Public Shared Event OnLoadEntities(ByVal selectedTab As UsesFilterTabItemControlViewModel, ByVal beforeOrAfter As BeforeOrAfter)

    ''' <summary>
    ''' UI tabs.
    ''' </summary>
    Public Property Tabs As ObservableCollection(Of UsesFilterTabItemViewModel)

    ''' <summary>
    ''' Selected UI tab.
    ''' </summary>
    Public WithEvents _selectedTab As UsesFilterTabItemViewModel
    Public Property SelectedTab As UsesFilterTabItemViewModel
        Get
            Return _selectedTab
        End Get
        Set(value As UsesFilterTabItemViewModel)
            If Equals(SelectedTab, value) Then Return
            _selectedTab = value

            ' A tab loads only while its browser content is empty, so reselecting a loaded tab
            ' keeps what it shows.
            If _selectedTab IsNot Nothing AndAlso Not _selectedTab.VaultBrowser.NavigationModel.Content.Any Then LoadEntities()
        End Set
    End Property

    ''' <summary>
    ''' Selected entity.
    ''' </summary>
    Private WithEvents _selectedEntity As IEntity
    Public Property SelectedEntity As IEntity
        Get
            Return _selectedEntity
        End Get
        Set(value As IEntity)
            If Equals(SelectedEntity, value) Then Return
            _selectedEntity = value
            ' All tabs are cleared, not just the selected one, so each other tab finds its content
            ' empty and reloads when next selected.
            ResetEntities()
        End Set
    End Property

    ' Reset
    Public Sub ResetEntities()
        For Each tab As UsesFilterTabItemViewModel In Tabs
            tab.VaultBrowser.ClearEntities()
        Next
        LoadEntities()
    End Sub

    ''' <summary>
    ''' Item relations.
    ''' </summary>
    Private WithEvents _itemRelations As ItemRelations
    Public ReadOnly Property ItemRelations As ItemRelations
        Get
            ' The relations are cached for the selected entity and rebuilt when the top item's
            ' iteration id differs from the selected entity's.
            If _itemRelations Is Nothing OrElse _itemRelations.TopItem.EntityIterationId <> SelectedEntity.EntityIterationId Then
                _itemRelations = New ItemRelations(SelectedEntity)
            End If

            Return _itemRelations
        End Get
    End Property

    Public Sub New(ByVal mainControl As UsesFilterTabItemControl)
        Tabs = New ObservableCollection(Of UsesFilterTabItemViewModel)
    End Sub

    '''' <summary>
    '''' Initialize selected and active tab.
    '''' </summary>
    Public Sub LoadEntities()
        ' Without both a tab and an entity, neither event is raised.
        If SelectedTab Is Nothing OrElse SelectedEntity Is Nothing Then Return

        ' raise load entities event.
        RaiseEvent OnLoadEntities(Me, BeforeOrAfter.Before)

        If Not SelectedTab.Configuration.IsCustom Then
            ' a static list of entities.
            Dim entities = ((ItemRelations.BomFiles.ToIEntities.Concat(ItemRelations.BomItems.ToIEntities)).Concat(ItemRelations.BomAttachments.ToIEntities)).ToArray()
            ' An entity reached both as a BOM file and as an attachment appears once; DistinctBy
            ' keeps the first occurrence, so the order files, items, attachments decides which
            ' instance survives.
            Dim distinctEntities = entities.DistinctBy(Function(x) x.EntityMasterId).ToArray()
            ' Only entities meeting the selected tab's condition lists reach the browser.
            Dim vaultValidatedEntities = VaultService.Instance.ValidateConditions(distinctEntities, _selectedTab.Configuration.ConditionLists).ToConditionMetEntities()

            SelectedTab.LoadEntities(vaultValidatedEntities)
        End If

        ' raise load entities event.
        RaiseEvent OnLoadEntities(Me, BeforeOrAfter.After)
    End Sub

#Region ""

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
#End Region
End Class
End Namespace
