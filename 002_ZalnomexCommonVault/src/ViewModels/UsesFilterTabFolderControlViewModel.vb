' Follows the same tab and selection flow as the file-based control, but treats the selected
' entity as a folder. Its id is collected together with sub-folder ids down to the configured
' depth. The latest files in all those folders, and optionally the files linked into them, are
' filtered by the tab's condition lists and loaded into the selected tab. Entity changes reset
' every tab. Tab switches load only empty tabs. Before and after events frame each load.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Currency.Properties
Imports Zalnomex.Common.Vault.Services.VaultExplorer
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels

Public Class UsesFilterTabFolderControlViewModel
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Separate from the file control's event; handlers must subscribe to this type to see folder
    ''' loads.
    ''' </summary>
    Public Shared Event OnLoadEntities(selectedTab As UsesFilterTabFolderControlViewModel, beforeOrAfter As BeforeOrAfter)

#Region "Properties"

#Region "ServiceProperties"

    ''' <summary>
    ''' Gives instance access to the singleton so Connection calls read through this property.
    ''' </summary>
    Public ReadOnly Property VaultService As VaultService
        Get
            Return VaultService.Instance
        End Get
    End Property

#End Region 'ServiceProperties

#Region "CollectionProperties"

    ''' <summary>
    ''' List of tabs all tabs use the same toolbar.
    ''' </summary>
    ''' <value>
    ''' A list of tabs where each tab contains an explorer control.
    ''' </value>
    Public Property Tabs As ObservableCollection(Of UsesFilterTabFolderViewModel)

#End Region 'CollectionProperties

#Region "SelectionProperties"

    ''' <summary>
    ''' The selected tab.
    ''' </summary>
    Public Property _selectedTab As UsesFilterTabFolderViewModel

    ''' <summary>
    ''' The currently selected tab.
    ''' </summary>
    ''' <value>
    ''' The selected tab in the control.
    ''' </value>
    Public Property SelectedTab As UsesFilterTabFolderViewModel
        Get
            Return _selectedTab
        End Get
        Set
            If Equals(SelectedTab, Value) Then Return
            _selectedTab = Value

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

            ' Clears all tabs and reloads the selected one, as in the file-based control.
            ResetEntities()
        End Set
    End Property

#End Region 'SelectionProperties

#Region "ModelProperties"

    Public Sub ResetEntities()
        For Each tab As UsesFilterTabFolderViewModel In Tabs
            tab.VaultBrowser.ClearEntities()
        Next

        LoadEntities()
    End Sub

#End Region 'ModelProperties

#End Region 'Properties

#Region "Constructors"

    Public Sub New(mainControl As UsesFilterTabFolderControl)
        Tabs = New ObservableCollection(Of UsesFilterTabFolderViewModel)()
    End Sub

#End Region 'Constructors

#Region "Methods"

    Public Sub LoadEntities()
        If (SelectedTab Is Nothing) OrElse (SelectedEntity Is Nothing) Then Return

        RaiseEvent OnLoadEntities(Me, BeforeOrAfter.Before)

        If (Not SelectedTab.Configuration.IsCustom) Then
            Dim folderIds As List(Of Long) = New List(Of Long)

            ' The selected entity's iteration id is used as the root folder id, so the selected
            ' entity is expected to be a folder.
            folderIds.Add(SelectedEntity.EntityIterationId)

            ' A depth of 0 or less searches only the root folder. With a depth of 3, the first
            ' call adds the children, and the loop runs for i = 1 and 2, adding grandchildren and
            ' then great-grandchildren.
            If SelectedTab.Configuration.NumberOfLevelsRecurse > 0 Then

                Dim childFolders As Autodesk.Connectivity.WebServices.Folder() = VaultService.Connection.WebServiceManager.DocumentService.GetFoldersByParentId(folderIds.First(), False)

                If Not childFolders.IsNullOrEmpty() Then

                    ' These are the children just found; they act as the parents for the next
                    ' level's query.
                    Dim parentFolderIds As Long() = childFolders.Select(Function(x) x.Id).ToArray()

                    folderIds.AddRange(parentFolderIds)

                    For i As Integer = 1 To SelectedTab.Configuration.NumberOfLevelsRecurse - 1

                        ' Stops descending as soon as a level yields no sub-folders.
                        If parentFolderIds.IsNullOrEmpty() Then Exit For

                        ' One batched call per level returns a FolderArray for each parent id;
                        ' parents without children are skipped below.
                        Dim someMoreFolders As FolderArray() = VaultService.Connection.WebServiceManager.DocumentService.GetFoldersByParentIds(parentFolderIds, False)
                        Dim nextFolderIds As List(Of Long) = New List(Of Long)

                        If Not someMoreFolders.IsNullOrEmpty() Then

                            For Each folderArray As FolderArray In someMoreFolders

                                If Not folderArray.Folders.IsNullOrEmpty() Then

                                    nextFolderIds.AddRange(folderArray.Folders.Select(Function(x) x.Id).ToArray())
                                End If
                            Next
                        End If

                        folderIds.AddRange(nextFolderIds)
                        ' Only the ids found at this level feed the next pass, so each folder is
                        ' queried as a parent once.
                        parentFolderIds = nextFolderIds.ToArray()
                    Next
                End If
            End If

            If folderIds.IsNullOrEmpty Then Return

            ' One call covers every collected folder; folders without files are dropped before the
            ' results are flattened into one list.
            Dim allLatestFiles = VaultService.Connection.WebServiceManager.DocumentService.GetLatestFilesByFolderIds(folderIds.ToArray(), False).Where(Function(x) Not x.Files.IsNullOrEmpty()).SelectMany(Function(x) x.Files).ToList()

            If SelectedTab.Configuration.IncludeLinks Then
                ' Asks only for links whose target class is "FILE" under the collected folders.
                Dim allFileLinks As Lnk() = VaultService.Connection.WebServiceManager.DocumentService.GetLinksByParentIds(folderIds.ToArray(), "FILE".ToSingleArray())

                If Not allFileLinks.IsNullOrEmpty() Then
                    ' Link targets are resolved by ToEntId to their latest file versions and
                    ' appended to the folder files.
                    Dim linkedFiles As File() = VaultService.Connection.WebServiceManager.DocumentService.GetLatestFilesByIds(allFileLinks.Select(Function(x) x.ToEntId).ToArray())

                    allLatestFiles.AddRange(linkedFiles)
                End If
            End If

            ' The gathered files are turned into file iterations so the same condition check as
            ' the file-based control can filter them.
            Dim validEntities As IEnumerable(Of IEntity) = VaultService.Instance.ValidateConditions(allLatestFiles.ToFileIterations(), _selectedTab.Configuration.ConditionLists).ToConditionMetEntities()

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
