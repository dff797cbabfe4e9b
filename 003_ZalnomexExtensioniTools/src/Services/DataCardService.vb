' Builds data card windows and tab controls for a selected Vault entity. CreateDataCardWindow only
' hosts the control that CreateDataCardControl returns. That method picks the first profile data
' card whose checked entity classes match the entity's class. It builds an Inventor-backed card
' when a document is passed and a Vault-backed card otherwise. For files it then calls
' AddItemDataCard, which may append a tab for the linked item. Tab 0 always holds the entity's own
' card, and tab 1 is kept for the item.
Imports System.Linq
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Extension.iTools.Models
Imports Zalnomex.Extension.iTools.ViewModels
Imports Zalnomex.Extension.iTools.Views.Controls
Imports Zalnomex.Extension.iTools.Views.Windows

Namespace Services
    Public Class DataCardService
        Public Shared ReadOnly Property VaultService As VaultService
            Get
                Return VaultService.Instance
            End Get
        End Property

        Public Shared Function CreateDataCardWindow(ByVal selectedEntity As IEntity, Optional inventorDocument As Global.Inventor.Document = Nothing) As DataCardWindow
            Dim dataCardWindow As New DataCardWindow
            Dim dataCardControl = CreateDataCardControl(selectedEntity, inventorDocument)

            dataCardWindow.ViewModel.Control = dataCardControl

            Return dataCardWindow
        End Function


        Public Shared Function CreateDataCardControl(ByVal selectedEntity As IEntity, inventorDocument As Global.Inventor.Document) As DataCardTabControl
            Dim dataCardControl As New DataCardTabControl
            Dim dataCardTabItem As New DataCardTabControlTabItemViewModel(selectedEntity)

            If inventorDocument IsNot Nothing Then
                ' FirstOrDefault gives Nothing when no card lists this class as checked, and the
                ' view model then gets Nothing as its configuration.
                Dim configuration = ConfigurationService.ActiveiToolsVaultProfile(False).DataCard.DataCards.FirstOrDefault(Function(ByVal x) x.EntityClasses.Any(Function(ByVal x2) x2.ClassIdChecked AndAlso x2.ClassId = selectedEntity.EntityClass.Id))
                ' The card is editable only when the entity is unlocked and checked out to the
                ' current user, and the save button shows exactly when Locked is False. For
                ' example, an unlocked file checked out to the user gives Locked False and a
                ' visible button.
                Dim documentDataCard As New DataCardTabInventorBaseControlViewModel With {.Configuration = configuration, .Locked = selectedEntity.IsLocked OrElse (Not selectedEntity.ToFileIteration.IsCheckedOutToCurrentUser), .SavePropertiesButtonVisible = (Not selectedEntity.IsLocked) AndAlso (selectedEntity.ToFileIteration.IsCheckedOutToCurrentUser), .SelectedInventorDocument = inventorDocument}

                dataCardTabItem.DataCard = documentDataCard
            Else
                Dim configuration = ConfigurationService.ActiveiToolsVaultProfile(False).DataCard.DataCards.FirstOrDefault(Function(ByVal x) x.EntityClasses.Any(Function(ByVal x2) x2.ClassIdChecked AndAlso x2.ClassId = selectedEntity.EntityClass.Id))
                ' AndAlso binds tighter than OrElse, so this reads IsLocked OrElse (FILE AndAlso
                ' checked out). A checked-out file locks even for its own user, and a non-file
                ' entity locks only through IsLocked.
                Dim documentDataCard As New DataCardTabVaultBaseControlViewModel With {.Configuration = configuration, .Locked = (selectedEntity.IsLocked OrElse (selectedEntity.EntityClass.Id = "FILE") AndAlso selectedEntity.ToFileIteration.IsCheckedOut)}

                documentDataCard.SavePropertiesButtonVisible = Not documentDataCard.Locked

                dataCardTabItem.DataCard = documentDataCard
            End If

            ' The entity's own card is added first, so it sits at index 0, which AddItemDataCard
            ' relies on.
            dataCardControl.ViewModel.Tabs.Add(dataCardTabItem)

            If selectedEntity.EntityClass.Id = "FILE" Then
                AddItemDataCard(selectedEntity, dataCardControl)
            End If

            Return dataCardControl
        End Function

        Public Shared Sub AddItemDataCard(ByVal selectedEntity As IEntity, ByVal editDataCardControl As DataCardTabControl)
            ' Removes an earlier item tab at index 1, so repeated calls replace the item card
            ' instead of stacking copies.
            If editDataCardControl.ViewModel.Tabs.Count > 1 Then
                editDataCardControl.ViewModel.Tabs.RemoveAt(1)
            End If

            ' This switch comes from the local-disc profile, while card configurations come from
            ' the active profile.
            If ConfigurationService.ActiveiToolsVaultProfileLocalDisc.General.EnableCombinedItemFileDataCard Then
                Dim itemIterations = VaultService.Connection.WebServiceManager.ItemService.GetItemsByFileId(selectedEntity.EntityIterationId)
                Dim configuration = ConfigurationService.ActiveiToolsVaultProfile(False).DataCard.DataCards.FirstOrDefault(Function(x) x.EntityClasses.Any(Function(x2) x2.ClassIdChecked AndAlso x2.ClassId = "ITEM"))

                ' The item tab is added only when exactly one item is linked and an ITEM card is
                ' configured. With zero or several items, only the file tab remains.
                If Not itemIterations.IsNullOrEmpty AndAlso itemIterations.Count = 1 AndAlso configuration IsNot Nothing Then
                    Dim itemRevision = itemIterations.First.ToItemRevision
                    Dim dataCardTabItem As New DataCardTabControlTabItemViewModel(itemRevision)

                    dataCardTabItem.DataCard.Configuration = configuration
                    ' Unlike the file tab, the lock here depends only on IsLocked, with no
                    ' checkout check.
                    dataCardTabItem.DataCard.Locked = itemRevision.IsLocked
                    dataCardTabItem.DataCard.SavePropertiesButtonVisible = Not itemRevision.IsLocked
                    editDataCardControl.ViewModel.Tabs.Add(dataCardTabItem)
                End If
            End If
        End Sub
    End Class
End Namespace
