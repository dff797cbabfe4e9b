' Attaches or detaches files on Vault items, change orders and custom objects through the web
' service manager of the shared Connection. Each method first reads what is already attached to
' its parent, then filters the requested entities against that set, and skips the server write
' when nothing would change. Items are rewritten with a complete attachment list and then
' committed. Change orders are edited with an add-id or remove-id array. Custom objects get one
' file link added or deleted per entity.
Imports AdWs = Autodesk.Connectivity.WebServices
Imports AdCurrency = Autodesk.DataManagement.Client.Framework.Vault.Currency
Imports AdEntities = Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports AdSettings = Autodesk.DataManagement.Client.Framework.Vault.Settings
Imports AdForms = Autodesk.DataManagement.Client.Framework.Forms
Imports AdVault = Autodesk.DataManagement.Client.Framework.Vault
Imports Zalnomex.Common.Vault.Forms
Imports System.Windows.Forms
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Interfaces

Namespace Services
Partial Public Class VaultService

#Region "Attachments"

    ''' <summary>
    ''' Builds the full desired attachment list (existing entries plus or minus the requested ones)
    ''' and sends that whole list, not a delta. Returns the parent unchanged when the list matches
    ''' the server, otherwise the committed revision.
    ''' </summary>
    Public Function UpdateItemAttachments(
                                         ByVal parentItem As AdEntities.ItemRevision,
                                         ByVal attachments As IEnumerable(Of AdEntities.IEntity),
                                         ByVal attachDetach As AttachDetach,
                                         Optional pin As Boolean = False
                                         ) As AdEntities.ItemRevision

        ' A locked item is rejected before any server call is made.
        If parentItem.Locked Then
            Throw New Exception("Item locked, unable to update attachments")
        End If

        ' Each existing Attmt, which carries its own Pin flag, is paired with its file iteration
        ' so later matching can work on iteration ids.
        Dim originalAttachments As New List(Of (Attmt As AdWs.Attmt, FileIt As AdEntities.FileIteration))
        Dim itemAttachments = Me.Connection.WebServiceManager.ItemService.GetAttachmentsByItemIds(
            parentItem.EntityIterationId.ToSingleArray
        ).FirstOrDefault

        ' With no existing attachments the list starts empty, and the no-change check below cannot
        ' succeed, so the server is always written in that case.
        If itemAttachments IsNot Nothing AndAlso itemAttachments.AttmtArray IsNot Nothing Then
            Dim fileIteration = Me.Connection.WebServiceManager.DocumentService.GetFilesByIds(
                itemAttachments.AttmtArray.Select(Function(x) x.FileId).ToArray
            ).ToFileIterations.ToList
            For Each fileIt In fileIteration
                originalAttachments.Add((itemAttachments.AttmtArray.First(Function(x) x.FileId = fileIt.EntityIterationId), fileIt))
            Next
        End If

        Select Case attachDetach
            Case AttachDetach.Attach
                attachments.ToList.ForEach(
                    Sub(att As AdEntities.IEntity)
                        ' Duplicates are detected by iteration id, not master id, so another
                        ' version of an already attached file is added as a new entry. New entries
                        ' take the pin argument; existing ones keep their stored Pin.
                        If Not originalAttachments.Any(Function(o) o.FileIt.EntityIterationId = att.EntityIterationId) Then
                            originalAttachments.Add((New AdWs.Attmt() With {.FileId = att.EntityIterationId, .Pin = pin}, att))
                        End If
                    End Sub
                )
            Case AttachDetach.Detach
                ' Requested entities that are not currently attached are simply ignored.
                originalAttachments.RemoveAll(
                    Function(att As (Attmt As AdWs.Attmt, FileIt As AdEntities.FileIteration)) As Boolean
                        Return (attachments.Any(Function(x) x.EntityIterationId = att.FileIt.EntityIterationId))
                    End Function
                )
        End Select

        ' Skips the update only if the counts match, every entry's Pin equals the pin argument,
        ' and every file id is already on the server. Example: two unpinned attachments, Attach of
        ' one of them with pin False gives 2 = 2 and all Pin False, so parentItem is returned. The
        ' same call with pin True fails the Pin test and forces a write.
        If itemAttachments IsNot Nothing AndAlso
            itemAttachments.AttmtArray IsNot Nothing AndAlso
            originalAttachments.Count = itemAttachments.AttmtArray.Count AndAlso
            originalAttachments.All(
            Function(x As (Attmt As AdWs.Attmt, FileIt As AdEntities.FileIteration)) As Boolean
                Return (x.Attmt.Pin = pin) AndAlso itemAttachments.AttmtArray.Any(Function(a) (a.FileId = x.FileIt.EntityIterationId))
            End Function) Then
            Return parentItem
        End If

        ' UpdateAttachments works on the revision id, and its result must then be passed to
        ' UpdateAndCommitItems for the change to be committed.
        Dim updatedItemAttachments =
            Me.Connection.WebServiceManager.ItemService.UpdateAttachments(
                parentItem.RevisionID,
                originalAttachments.Select(Function(x) x.Attmt).ToArray
            )
        Me.Connection.WebServiceManager.ItemService.UpdateAndCommitItems(
            updatedItemAttachments.ToSingleArray
        )

        Return updatedItemAttachments.ToItemRevision
    End Function

    ''' <summary>
    ''' Compares by master id, so any version of a file already on the change order counts as
    ''' present. Attachments and file records are merged, so a file found in either set is not added
    ''' again.
    ''' </summary>
    Public Function UpdateChangeOrderAttachments(
                                                ByVal parentChangeOrder As AdEntities.ChangeOrder,
                                                ByVal attachments As IEnumerable(Of AdEntities.IEntity),
                                                ByVal attachDetach As AttachDetach
                                                ) As AdEntities.ChangeOrder
        Dim allItemAttachments As AdEntities.IEntity() =
           (Me.GetChangeOrderAttachments(parentChangeOrder).Union(Me.GetChangeOrderFileRecords(parentChangeOrder))).ToArray
        ' An empty Long array, not Nothing, is passed in the sixth argument of both
        ' UpdateChangeOrder calls.
        Dim emptyIds As Long() = New Long(-1) {}
        Select Case attachDetach
            Case AttachDetach.Attach
                Dim attachmentsToAdd As AdEntities.IEntity() =
               attachments.Where(Function(x) allItemAttachments.All(Function(y) y.EntityMasterId <> x.EntityMasterId)).ToArray

                ' Returning here avoids opening an edit when there is nothing to add.
                If Not (attachmentsToAdd.Any) Then Return parentChangeOrder

                ' EditChangeOrder must come first. Its Id is used for the update, and number,
                ' title, description and deadline are copied from the parent so they stay as they
                ' are. The ids to add go in the tenth argument.
                Dim editChangeOrder = Me.Connection.WebServiceManager.ChangeOrderService.EditChangeOrder(parentChangeOrder.EntityIterationId)
                editChangeOrder = Me.Connection.WebServiceManager.ChangeOrderService.UpdateChangeOrder(
                    editChangeOrder.Id,
                    parentChangeOrder.Number,
                    parentChangeOrder.Title,
                    parentChangeOrder.Description,
                    parentChangeOrder.ApprovalDeadline,
                    emptyIds,
                    Nothing,
                    Nothing,
                    Nothing,
                    attachmentsToAdd.Select(Function(x) x.EntityMasterId).ToArray,
                    Nothing, Nothing, Nothing, Nothing,
                    Nothing, Nothing, Nothing, 0,
                    Nothing, Nothing
                )

                Return editChangeOrder.ToChangeOrder
            Case AttachDetach.Detach
                ' Only requested entities whose master id is already on the change order are sent.
                ' In this call they go in the eleventh argument.
                Dim attachmentsToDelete As AdEntities.IEntity() =
                    attachments.Where(Function(x) allItemAttachments.Any(Function(y) y.EntityMasterId = x.EntityMasterId)).ToArray

                If Not (attachmentsToDelete.Any) Then Return parentChangeOrder

                Dim editChangeOrder = Me.Connection.WebServiceManager.ChangeOrderService.EditChangeOrder(parentChangeOrder.EntityIterationId)
                editChangeOrder = Me.Connection.WebServiceManager.ChangeOrderService.UpdateChangeOrder(
                    editChangeOrder.Id,
                    parentChangeOrder.Number,
                    parentChangeOrder.Title,
                    parentChangeOrder.Description,
                    parentChangeOrder.ApprovalDeadline,
                    emptyIds, Nothing, Nothing, Nothing, Nothing,
                    attachmentsToDelete.Select(Function(x) x.EntityMasterId).ToArray,
                    Nothing, Nothing, Nothing,
                    Nothing, Nothing, Nothing, 0,
                    Nothing, Nothing
                )

                Return editChangeOrder.ToChangeOrder
            ' Any other AttachDetach value leaves the change order unchanged.
            Case Else
                Return parentChangeOrder
        End Select

    End Function

    ''' <summary>
    ''' Works on "FILE" links of the custom object. Each linked file is compared by the master id of
    ''' its latest version, so the version a link points to does not matter.
    ''' </summary>
    Public Sub UpdateCustomObjectAttachments(
                                             ByVal parentCustomObject As AdEntities.CustomObject,
                                             ByVal attachments As IEnumerable(Of AdEntities.IEntity),
                                             ByVal attachDetach As AttachDetach
                                             )

        Dim allLinks = (
            Me.Connection.WebServiceManager.DocumentService.GetLinksByParentIds(
                parentCustomObject.EntityIterationId.ToSingleArray, New String() {"FILE"}
            )
        )
        Dim allFilesLinkedToCo = Enumerable.Empty(Of AdWs.File)
        ' A null or empty link result leaves the file set empty, so Attach adds every requested
        ' entity and Detach returns without deleting anything.
        If allLinks Is Nothing = False AndAlso allLinks.Any Then
            allFilesLinkedToCo = Me.Connection.WebServiceManager.DocumentService.GetLatestFilesByIds(
                allLinks.Select(Function(f) f.ToEntId).ToArray
            )
        End If

        Select Case attachDetach
            Case AttachDetach.Attach
                Dim attachmentsToAdd As AdEntities.IEntity() =
                    attachments.Where(Function(x) allFilesLinkedToCo.All(Function(y) y.MasterId <> x.EntityMasterId)).ToArray
                If Not (attachmentsToAdd.Any) Then Exit Sub

                For Each attachment In attachmentsToAdd
                    ' One AddLink call per entity, using the entity's class id and iteration id.
                    Me.Connection.WebServiceManager.DocumentService.AddLink(
                        parentCustomObject.EntityIterationId, attachment.EntityClass.Id, attachment.EntityIterationId, Nothing
                    )
                Next

            Case AttachDetach.Detach
                Dim attachmentsToDelete As AdEntities.IEntity() =
                      attachments.Where(Function(x) allFilesLinkedToCo.Any(Function(y) y.MasterId = x.EntityMasterId)).ToArray

                If Not (attachmentsToDelete.Any) Then Exit Sub

                ' Resolves each link's latest file again, with one call per link, and deletes
                ' every link whose master id was requested. Several links to the same master are
                ' all removed.
                For Each link In allLinks
                    Dim masterId = Me.Connection.WebServiceManager.DocumentService.GetLatestFilesByIds(
                        link.ToEntId.ToSingleArray
                    ).First.MasterId
                    If attachmentsToDelete.Any(Function(x) x.EntityMasterId = masterId) Then
                        Me.Connection.WebServiceManager.DocumentService.DeleteLinks(
                            link.Id.ToSingleArray
                        )
                    End If
                Next

        End Select

    End Sub

#End Region

End Class
End Namespace
