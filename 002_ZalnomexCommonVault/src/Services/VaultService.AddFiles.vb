' Adds local files to the Vault, links them as design visualization or design representation
' attachments to a parent entity, and edits item BOMs. The AddFile overloads turn a path or folder
' into a Vault folder and hand the file to FileManager, reporting failure through AddFileResult
' instead of throwing. AddFileAsDesignRepresentation builds on them, along with the category,
' state and revision helpers, to either create a representation or check a new version into an
' existing one. The item methods always edit a work-in-progress copy and either commit it or undo
' the edit.
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties
Imports Zalnomex.Common
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Utils

Namespace Services

  Partial Public Class VaultService

    ''' <summary>
    ''' Maps a file under WorkFolder to the matching Vault folder, creates that folder through
    ''' CreateFolder, and adds the file there. Failures come back as an unsuccessful result with the
    ''' exception message, so callers must check Success.
    ''' </summary>
    Public Function AddFile(workfolderFullName As String, comment As String,
                            fileClassification As FileClassification, Optional hidden As Boolean = False) As AddFileResult
      Try
        Dim folderFullName = IO.Path.GetDirectoryName(workfolderFullName)
        ' A file directly in the work folder root yields a directory without the trailing
        ' backslash, so the Replace below would not match. With WorkFolder "C:\Work\" and file
        ' "C:\Work\a.ipt", the directory "C:\Work" becomes "C:\Work\" and then "$/". A file at
        ' "C:\Work\Sub\a.ipt" gives "$/Sub".
        If Not folderFullName.EndsWith("\") AndAlso folderFullName & "\" = WorkFolder Then folderFullName &= "\"
        ' String.Replace is ordinal and case-sensitive, so the path must use the same casing as
        ' WorkFolder or it stays a local path.
        folderFullName = folderFullName.Replace(WorkFolder, "$/").Replace("\", "/")
        Dim vaultFolder As Autodesk.Connectivity.WebServices.Folder = CreateFolder(folderFullName, False)
        ' FileManager.AddFile needs the framework Folder entity, so the web-service folder is
        ' wrapped with the current connection.
        Dim targetFolder = New Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.Folder(Connection, vaultFolder)
        Dim file = Connection.FileManager.AddFile(targetFolder, comment, Nothing, Nothing, fileClassification, hidden,
                                                  workfolderFullName.ToFilePathAbsolute)
        Return New AddFileResult(True, file, "Vault success")
      Catch ex As Exception
        Return New AddFileResult(False, Nothing, ex.Message)
      End Try
    End Function

    ''' <summary>
    ''' Resolves or creates the Vault folder from a "$/..." path, then delegates to the overload
    ''' that takes a folder object.
    ''' </summary>
    Public Function AddFile(fileFullName As String, comment As String, fileClassification As FileClassification, targetFolder As String,
                            hidden As Boolean) As AddFileResult
      Try
        Dim createdFolder As Autodesk.Connectivity.WebServices.Folder = CreateFolder(targetFolder, False)
        Return AddFile(fileFullName, comment, fileClassification, createdFolder, hidden)
      Catch ex As Exception
        Return New AddFileResult(False, Nothing, ex.Message)
      End Try
    End Function

    ''' <summary>
    ''' Does the actual add into an already resolved Vault folder. Any exception, including one from
    ''' the folder conversion, becomes a failed result.
    ''' </summary>
    Public Function AddFile(fileFullName As String, comment As String, fileClassification As FileClassification,
                            folder As Autodesk.Connectivity.WebServices.Folder, hidden As Boolean) As AddFileResult
      Try
        Dim file = Connection.FileManager.AddFile(folder.ToFolder, comment, Nothing, Nothing, fileClassification, hidden,
                                                  fileFullName.ToFilePathAbsolute)
        Return New AddFileResult(True, file, "Vault success")
      Catch ex As Exception
        Return New AddFileResult(False, Nothing, ex.Message)
      End Try
    End Function

    ''' <summary>
    ''' Links fileToAdd to parentFile as a design visualization attachment. Both ends use iteration
    ''' ids, so the link targets the specific versions passed in.
    ''' </summary>
    Public Sub AddDesignVisualizationFileAttachment(parentFile As IEntity, fileToAdd As IEntity)
      Dim fas = New FileAssocParam() With {
        .Typ = AssociationType.Attachment,
        .CldFileId = fileToAdd.EntityIterationId
      }
      Connection.WebServiceManager.DocumentService.AddDesignVisualizationFileAttachment(parentFile.EntityIterationId, fas)
    End Sub

    ''' <summary>
    ''' Same as the visualization variant, but registers the child as a design representation
    ''' attachment of the parent iteration.
    ''' </summary>
    Public Sub AddDesignRepresentationFileAttachment(parentFile As IEntity, fileToAdd As IEntity)
      Dim fas = New FileAssocParam() With {
        .Typ = AssociationType.Attachment,
        .CldFileId = fileToAdd.EntityIterationId
      }
      Connection.WebServiceManager.DocumentService.AddDesignRepresentationFileAttachment(parentFile.EntityIterationId, fas)
    End Sub

    Public Sub RemoveDesignRepresentationFileAttachment(parentFile As IEntity, fileToRemove As IEntity)
      Connection.WebServiceManager.DocumentService.RemoveDesignRepresentationFileAttachment(parentFile.EntityIterationId,
                                                                                            fileToRemove.EntityIterationId)
    End Sub

    ''' <summary>
    ''' Unlike AddFile, this throws when the add fails, so the attachment is only made for a file
    ''' that was really added.
    ''' </summary>
    Public Sub AddDesignVisualizationFileAttachment(fileFullName As String, comment As String, targetFolder As String, hidden As Boolean,
                                                    parentEntity As IEntity)
      Dim result = AddFile(fileFullName, comment, FileClassification.DesignVisualization, targetFolder, hidden)
      If Not result.Success Then
        Throw New Exception($"Failed add file to vault: {result.Message.ToErrorDescription}")
      End If
      AddDesignVisualizationFileAttachment(parentEntity, result.AddedFile)
    End Sub

    ''' <summary>
    ''' Creates or updates the design representation file named after fileFullName in targetFolder,
    ''' and returns the resulting entity. A new file gets its category, attachment, state and
    ''' revision applied after it is added. For an existing file, category, state and revision are
    ''' adjusted first, then it is checked out, the local content is checked in, and the parent
    ''' attachment is added if it is missing.
    ''' </summary>
    Public Function AddFileAsDesignRepresentation(fileFullName As String, comment As String,
                                                  targetFolder As Autodesk.Connectivity.WebServices.Folder, hidden As Boolean,
                                                  parentEntity As IEntity, syncStateWithParent As Boolean, syncRevisionWithParent As Boolean,
                                                  attachToParent As Boolean, addToCategoryName As String) As IEntity

      If String.IsNullOrEmpty(comment) Then
        comment = "Updated/created by iTools"
      End If
      If targetFolder Is Nothing Then Throw New Exception($"No targetfolder set in {NameOf(AddFileAsDesignRepresentation)}")
      Dim targetEntity As IEntity
      ' Builds the Vault path of the expected representation, e.g. "$/Parts/Out" and "C:\x\a.pdf"
      ' give "$/Parts/Out/a.pdf".
      Dim dr = String.Format("{0}/{1}", targetFolder.FullName, IO.Path.GetFileName(fileFullName))
      Dim designRepresentation = Connection.WebServiceManager.DocumentService.FindLatestFilesByPaths({dr}).FirstOrDefault
      ' The lookup result is treated as absent when its Id is -1, which selects the create branch.
      If designRepresentation.Id = -1 Then
        Dim addFileResult = AddFile(fileFullName, comment, FileClassification.DesignRepresentation, targetFolder, hidden)
        If Not addFileResult.Success Then
          Throw New Exception($"Failed add file to vault: {addFileResult.Message.ToErrorDescription}")
        End If

        If Not String.IsNullOrWhiteSpace(addToCategoryName) Then
          ' The category is only changed when it is missing or differs by exact name, to avoid
          ' redundant updates.
          If addFileResult.AddedFile.Category Is Nothing OrElse addFileResult.AddedFile.Category.Name <> addToCategoryName Then
            addFileResult.AddedFile = UpdateDesignRepresentationCategory(addFileResult.AddedFile, addToCategoryName)
          End If
        End If

        ' In this branch the attachment is made before state and revision sync, so it points at
        ' the iteration returned by the category step.
        If attachToParent Then
          AddDesignRepresentationFileAttachment(parentEntity, addFileResult.AddedFile)
        End If
        If syncStateWithParent Then
          addFileResult.AddedFile = SyncState(parentEntity, addFileResult.AddedFile)
        End If
        If syncRevisionWithParent Then
          addFileResult.AddedFile = SyncRevision(parentEntity, addFileResult.AddedFile)
        End If
        targetEntity = addFileResult.AddedFile
      Else
        ' A file checked out by anyone blocks the update, since this method takes its own checkout
        ' below.
        If designRepresentation.CheckedOut Then
          Throw New Exception($"File checked out: {designRepresentation.Name}, unable to update with new version")
        End If

        If Not String.IsNullOrWhiteSpace(addToCategoryName) Then
          If designRepresentation.Cat Is Nothing OrElse designRepresentation.Cat.CatName <> addToCategoryName Then
            designRepresentation = UpdateDesignRepresentationCategory(designRepresentation.ToFileIteration, addToCategoryName)
          End If
        End If

        ' Each sync returns a new iteration, which is converted back and reused, so the checkout
        ' below acts on the latest version.
        If syncStateWithParent Then
          designRepresentation = SyncState(parentEntity, designRepresentation.ToFileIteration).ToBaseFile
        End If
        If syncRevisionWithParent Then
          designRepresentation = SyncRevision(parentEntity, designRepresentation.ToFileIteration).ToBaseFile
        End If
        ' The checkout result replaces designRepresentation, because check-in must be given the
        ' checked-out iteration.
        designRepresentation = Connection.WebServiceManager.DocumentService.CheckoutFile(designRepresentation.Id,
                                                                                         CheckoutFileOptions.Master, Environment.MachineName,
                                                                                         WorkFolder, "check out for update", New ByteArray())
        'Nieuwe versie toevoegen in de bestaande file.
        Dim newRepresentation As FileIteration = Nothing
        Try
          newRepresentation = Connection.FileManager.CheckinFile(designRepresentation.ToFileIteration, comment, False, Nothing, Nothing, False,
                                                                 Nothing, FileClassification.DesignRepresentation, hidden,
                                                                 fileFullName.ToFilePathAbsolute)
        Catch
          ' If check-in fails, the checkout is undone by master id so the file is not left locked,
          ' and the original exception is rethrown unchanged.
          Dim undoTicket As ByteArray = Nothing
          Connection.WebServiceManager.DocumentService.UndoCheckoutFile(designRepresentation.MasterId, undoTicket)
          Throw
        End Try
        If attachToParent Then
          Dim files = GetFileAttachments(parentEntity.ToSingleArray, True)
          ' Attaches only when none of the parent's current attachments has the same path
          ' according to FilePathComparer, which prevents duplicate links on repeated updates.
          If files.Where(Function(x) FilePathComparer.Compare(x.FullPath, newRepresentation.FullPath) = True).Any = False Then
            AddDesignRepresentationFileAttachment(parentEntity, newRepresentation)
          End If
        End If
        targetEntity = newRepresentation
      End If
      Return targetEntity
    End Function

    ''' <summary>
    ''' Clears the lifecycle definition on the master, then the revision definition and number on
    ''' the iteration, then applies the category. Each step uses the iteration returned by the step
    ''' before it, so the order matters.
    ''' </summary>
    Public Function UpdateDesignRepresentationCategory(designRepresentation As FileIteration, addToCategoryName As String) As FileIteration
      designRepresentation = SetFileLifeCycleDefinitionToNull(designRepresentation.EntityMasterId.ToSingleArray).First.ToFileIteration
      designRepresentation = SetFileRevisionDefinitionAndNumberToNull(designRepresentation.EntityIterationId.ToSingleArray).First.ToFileIteration
      Dim representations As IEnumerable(Of FileIteration) = designRepresentation.ToSingleArray
      Dim ent = UpdateCategory(representations, addToCategoryName)
      Return ent.First.ToFileIteration
    End Function

    ''' <summary>
    ''' Copies the source's lifecycle state name onto the target using the target's own lifecycle
    ''' definition, so the state name must exist there. A blank source state leaves the target
    ''' unchanged, and an empty update result also keeps the original target. Errors are rethrown
    ''' with the state name in the message.
    ''' </summary>
    Public Function SyncState(sourceEntity As IEntity, targetEntity As IEntity) As IEntity
      Try
        If Not String.IsNullOrWhiteSpace(sourceEntity.ToFileIteration.LifecycleInfo.StateName) Then
          targetEntity = If(UpdateLifeCycleState(targetEntity.ToSingleArray, targetEntity.ToFileIteration.LifecycleInfo.DefinitionId,
                                              sourceEntity.ToFileIteration.LifecycleInfo.StateName,
                                              $"Updated state to {sourceEntity.ToFileIteration.LifecycleInfo.StateName}").FirstOrDefault, targetEntity)
        End If
        Return targetEntity
      Catch ex As Exception
        Throw New Exception(
          $"Failed sync state: {sourceEntity.ToFileIteration.LifecycleInfo.StateName} - {ex.Message.ToErrorDescription}")
      End Try
    End Function

    ''' <summary>
    ''' Applies the source's revision scheme and label to the target. A blank label means no change.
    ''' An empty update result makes First throw, and that error is wrapped with the label.
    ''' </summary>
    Public Function SyncRevision(sourceEntity As IEntity, targetEntity As IEntity) As IEntity
      Try
        If Not String.IsNullOrWhiteSpace(sourceEntity.ToFileIteration.RevisionInfo.RevisionLabel) Then
          targetEntity = UpdateRevision(targetEntity.ToSingleArray, sourceEntity.ToFileIteration.RevisionInfo.RevSchemaId,
                                         sourceEntity.ToFileIteration.RevisionInfo.RevisionLabel,
                                         $"Updated revision to {sourceEntity.ToFileIteration.RevisionInfo.RevisionLabel}").First
        End If
        Return targetEntity
      Catch ex As Exception
        Throw New Exception(
          $"Failed sync revision: {sourceEntity.ToFileIteration.RevisionInfo.RevisionLabel} - {ex.Message.ToErrorDescription}")
      End Try
    End Function

    ''' <summary>
    ''' Creates an item revision in the category, gives it the number itemName through the ITEM
    ''' scheme named "Mapped", commits it, and then sets EquivalenceValue in a second update.
    ''' </summary>
    Public Function CreateItem(categoryId As Long, itemName As String, title As String, description As String) As ItemRevision
      Dim newItem = Connection.WebServiceManager.ItemService.AddItemRevision(categoryId)
      newItem.Title = title
      newItem.Detail = description
      Dim numbers = New StringArray With {
        .Items = {itemName}
      }
      Dim errors As ProductRestric() = Nothing
      ' If no ITEM scheme is named "Mapped", this yields Nothing and the next statement fails on
      ' SchmID.
      Dim mappedNumberingSchema = NumberingSchemes("ITEM", Nothing).Where(Function(s) s.Name = "Mapped").Select(Function(s) s).FirstOrDefault
      ' Only one master id and one number are passed, so element 0 is the number for this item.
      Dim number = Connection.WebServiceManager.ItemService _
        .AddItemNumbers({newItem.MasterId}, {mappedNumberingSchema.SchmID}, {numbers}, errors)(0)
      newItem.ItemNum = number.ItemNum1
      Connection.WebServiceManager.ItemService.UpdateAndCommitItems(newItem.ToSingleArray)

      'Unpredictable behavior on update properties and itemnum. Setting only itemnum first and come back to add other properties.
      Dim itemPropValues = New Dictionary(Of PropDef, Object)
      ' The default indexer, given "ITEM", supplies property definitions. First throws if
      ' EquivalenceValue is not among them.
      itemPropValues.Add(Me("ITEM").First(Function(x) x.SysName = "EquivalenceValue"), newItem.ItemNum)

      Dim updateibleItem As IEntity = newItem.ToItemRevision
      Return CType(SetPropertyValue(updateibleItem, itemPropValues).First, ItemRevision)
    End Function

    ''' <summary>
    ''' Adds itemToAdd as a new BOM row of parentItem unless a row with the same child master id
    ''' already exists. It returns the parentItem object that was passed in, not a reloaded
    ''' revision.
    ''' </summary>
    Public Function AddItemToBom(parentItem As ItemRevision, itemToAdd As ItemRevision, quantity As Double, unit As String) As ItemRevision
      Dim boms = Connection.WebServiceManager.ItemService.GetItemBOMAssociationsByItemIds({parentItem.EntityIterationId}, False)
      Dim maxPositionNum As Integer = 0
      ' The new row goes after the highest BOMOrder. With rows ordered 1, 2 and 3, the child gets
      ' BOMOrder 4 and PositionNum "4".
      If boms IsNot Nothing Then maxPositionNum = boms.Max(Function(ia) ia.BOMOrder)
      If boms Is Nothing OrElse boms.Any(Function(b) b.CldItemMasterID = itemToAdd.EntityMasterId) = False Then
        Dim itemAssParam = New Autodesk.Connectivity.WebServices.ItemAssocParam With {
          .EditAct = Autodesk.Connectivity.WebServices.BOMEditAction.Add,
          .CldItemID = itemToAdd.EntityIterationId,
          .BOMOrder = maxPositionNum + 1,
          .PositionNum = CStr(maxPositionNum + 1),
          .Quant = quantity,
          .UnitID = Units.First(Function(u) u.Abbreviation = unit).Id
        }

        ' BOM changes need an editable work-in-progress copy. On any failure the edit is undone so
        ' the item is not left in edit.
        Dim wipItem = Connection.WebServiceManager.ItemService.EditItems({parentItem.RevisionID}).First
        Try
          Connection.WebServiceManager.ItemService.UpdateItemBOMAssociations(wipItem.Id, {itemAssParam},
                                                                             BOMViewEditOptions.ReturnOccurrences)
          Connection.WebServiceManager.ItemService.UpdateAndCommitItems({wipItem})
        Catch ex As Exception
          Connection.WebServiceManager.ItemService.UndoEditItems({wipItem.Id})
          Throw New Exception($"Failed add item to bom: {ex.Message.ToErrorDescription}")
        End Try
      End If
      Return parentItem
    End Function

    ''' <summary>
    ''' Removes every BOM row whose child master matches itemToRemove and renumbers the remaining
    ''' rows, then returns the latest revision of the parent reloaded from the server. If the child
    ''' is absent, no edit is made and the reloaded parent is returned.
    ''' </summary>
    Public Function DeleteItemFromBom(parentItem As ItemRevision, itemToRemove As ItemRevision) As ItemRevision
      Try

        If Connection.WebServiceManager.ItemService.GetItemBOMAssociationsByItemIds(parentItem.EntityIterationId.ToSingleArray, False) _
          .Any(Function(a) a.CldItemMasterID = itemToRemove.EntityMasterId) Then
          Dim wipItem As Item = Connection.WebServiceManager.ItemService.EditItems({parentItem.RevisionID}).First
          ' Rows are read again from the work-in-progress copy, because delete and update actions
          ' must reference that copy's row ids.
          Dim boms = Connection.WebServiceManager.ItemService.GetItemBOMAssociationsByItemIds(wipItem.Id.ToSingleArray, False)
          Dim itemAssParams As New List(Of ItemAssocParam)
          Dim counter As Integer = 0
          For Each bom In boms
            Dim k = New ItemAssocParam
            If bom.CldItemMasterID = itemToRemove.EntityMasterId Then
              k.EditAct = BOMEditAction.Delete
              k.Id = bom.Id
            Else
              ' Remaining rows are renumbered consecutively in read order, both in BOMOrder and in
              ' PositionNum. With rows A, B and C where B is removed, A gets 1 and C gets 2.
              counter += 1
              ' Update actions resend the existing quantity, unit and flags, so only the order and
              ' position change.
              k.Id = bom.Id
              k.EditAct = BOMEditAction.Update
              k.CldItemID = bom.CldItemID
              k.Quant = bom.Quant
              k.IsStatic = bom.IsStatic
              k.InstCount = bom.InstCount
              k.IsIncluded = bom.IsIncluded
              k.UnitID = bom.UnitID
              k.UnitSize = bom.UnitSize
              k.BOMOrder = counter
              k.PositionNum = CStr(counter)
            End If
            itemAssParams.Add(k)
          Next
          Try
            Connection.WebServiceManager.ItemService.UpdateItemBOMAssociations(wipItem.Id, itemAssParams.ToArray,
                                                                               BOMViewEditOptions.ReturnOccurrences)
            Connection.WebServiceManager.ItemService.UpdateAndCommitItems({wipItem})
          Catch ex As Exception
            Connection.WebServiceManager.ItemService.UndoEditItems({wipItem.Id})
            Throw New Exception($"Failed delete item: {ex.Message.ToErrorDescription}")
          End Try
        End If

      Catch ex As Exception
        ' An inner failure arrives here already wrapped as "Failed delete item" and is wrapped a
        ' second time.
        Throw New Exception($"General error delete item from bom: {ex.Message.ToErrorDescription}")
      End Try
      Dim updatedItem = Connection.WebServiceManager.ItemService.GetLatestItemByItemMasterId(parentItem.EntityMasterId)
      Return New ItemRevision(Connection, updatedItem)
    End Function

    ''' <summary>
    ''' Creates the local work-folder directory for parentFolder and for every folder the service
    ''' returns under it. The true argument asks GetFoldersByParentId to recurse, so nested
    ''' subfolders are included.
    ''' </summary>
    Public Sub ReplicateFoldersToWorkFolder(parentFolder As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.Folder)
      Try
        FileService.CreateDir(parentFolder.ToWorkFolderFullName(), False)
        Dim folders = Connection.WebServiceManager.DocumentService.GetFoldersByParentId(parentFolder.EntityIterationId, True)
        ' A null or empty result means there are no child folders, so only the parent directory is
        ' created.
        If folders IsNot Nothing AndAlso folders.Length > 0 Then
          For Each childFolder In folders
            FileService.CreateDir(childFolder.ToFolder.ToWorkFolderFullName(), False)
          Next
        End If
      Catch ex As Exception
        Throw ex
      End Try
    End Sub


  End Class
End Namespace
