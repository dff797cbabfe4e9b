Imports System.Drawing.Printing
Imports System.IO
Imports System.Net.WebRequestMethods
Imports System.Web
Imports System.Windows
Imports Autodesk.Connectivity.Explorer.Extensibility
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework
Imports Autodesk.DataManagement.Client.Framework.Currency
Imports Autodesk.DataManagement.Client.Framework.Currency.Connections
Imports Autodesk.DataManagement.Client.Framework.Currency.Forms
Imports Autodesk.DataManagement.Client.Framework.Currency.Links
Imports Autodesk.DataManagement.Client.Framework.Currency.Properties
Imports Autodesk.DataManagement.Client.Framework.Currency.Settings
Imports Autodesk.DataManagement.Client.Framework.Vault.Commands
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms
Imports Autodesk.DataManagement.Client.Framework.Vault.Settings
Imports Autodesk.DataManagement.Client.Framework.Vault.Validation
Imports Newtonsoft.Json
Imports Zalnomex.Common
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Events
Imports Zalnomex.Common.GUIs.Helpers
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Extension

Namespace Services
''' <summary>
''' The VaultService class provides a variety of utility functions for interacting with the Autodesk Vault API.
''' It offers extensive functionality for managing files, folders, properties, and workflows within a Vault environment.
''' </summary>
''' <remarks>
''' This is the main service class that handles most Vault operations. It includes methods for:
''' - File and folder management (upload, download, copy, delete)
''' - Property and category management
''' - Workflow and lifecycle state handling
''' - Connection management and folder structure navigation
''' </remarks>
Partial Public Class VaultService

#Region "Create"
    ''' <summary>
    ''' Collects PDF attachments and merges them into a single document if requested.
    ''' Handles watermarking, merging, and file organization for PDF attachments.
    ''' </summary>
    ''' <param name="attachmentCollector">The collector containing PDF processing settings and options.</param>
    ''' <param name="attachmentsAndParents">List of collected PDF attachments and their parent entities.</param>
    ''' <param name="toClipBoard">List to store file paths for clipboard operations.</param>
    ''' <remarks>
    ''' This method handles:
    ''' 1. Watermarking of individual PDFs if configured
    ''' 2. Merging of multiple PDFs based on sorting criteria
    ''' 3. File organization and cleanup
    ''' </remarks>
    Private Sub CollectPdfAttachments(attachmentCollector As AttachmentCollectorPdf,
                                      attachmentsAndParents As List(Of AttachmentsAndParent),
                                      ByRef toClipBoard As List(Of String))
        'Since we already egt the attachments clean them up before processing
        attachmentsAndParents.RemoveAll(Function(x) Not x.AttachmentFullFileNames.Any())
        'if we have no attachments do nothing
        If Not attachmentsAndParents.Any Then Return
        ' The watermark pass runs before the merge, so a merged PDF is built from the watermarked
        ' files.
        If attachmentCollector.Watermarker IsNot Nothing Then
            If attachmentCollector.Watermarker.AskForText Then
                Dim response = DialogService.GetStringFromUser("Enter text for watermark", Now().ToShortDateString)
                ' A non-zero result means the dialog was not confirmed, and the whole collection
                ' stops before any file is watermarked.
                If response.Item1 <> 0 Then Exit Sub
                Dim staticText = response.Item2
                ' The single static item makes every PDF in this run carry the same text the user
                ' entered, replacing whatever naming scheme the watermarker had.
                Dim namingScheme = New NamingSchemeBase("Static")
                namingScheme.SchemeItems.Add(New NamingSchemeItemStatic With {.StaticText = staticText})

                attachmentCollector.Watermarker.NamingScheme = namingScheme
            End If
            For Each attachmentsAndParent In attachmentsAndParents
                For Each attachmentFullFileName In attachmentsAndParent.AttachmentFullFileNames
                    Dim pdfFileName = attachmentFullFileName
                    ' Source and target are the same path, so the merge below reads whatever
                    ' WriteToPdf leaves at that path.
                    PdfService.WriteToPdf(attachmentFullFileName, pdfFileName, attachmentsAndParent.Parent, attachmentCollector.Watermarker)
                Next
            Next
        End If
        If attachmentCollector.MergePdfs Then
            Dim pdfsToMerge As New List(Of PdfToMerge)
            ' The RemoveAll and early return above ensure at least one parent with at least one
            ' attachment, so both First calls have an element to return.
            Dim nameDialogResult = DialogService.GetStringFromUser("Enter name of merged pdf", IO.Path.GetFileName(attachmentsAndParents.First().AttachmentFullFileNames.First()))
            ' Cancelling here leaves toClipBoard unchanged, but any watermarking above has already
            ' been written.
            If nameDialogResult.Item1 <> 0 Then Exit Sub

            Dim mergedPdfName = nameDialogResult.Item2
            ' The extension check ignores case, so "Report" becomes "Report.pdf" while "a.PDF" is
            ' kept as is.
            If Not mergedPdfName.ToUpper.EndsWith(".PDF") Then mergedPdfName += ".pdf"

            ' Each merge gets a fresh temp folder, so the chosen name cannot clash with an earlier
            ' merged file.
            mergedPdfName = Path.Combine(FileService.GetNewTempFolderFullName(), mergedPdfName)


            For Each attachmentsAndParent In attachmentsAndParents
                For Each attachmentFullFileName In attachmentsAndParent.AttachmentFullFileNames
                    'Get Sorting

                    Dim sortBy0 As String = String.Empty
                    Dim sortBy1 As String = String.Empty
                    Dim sortBy2 As String = String.Empty
                    Dim sortBy3 As String = String.Empty
                    Dim sortBy4 As String = String.Empty

                    ' Only the first five sorters feed a sort key; any further sorters are read
                    ' but ignored by Case Else.
                    For i = 0 To attachmentCollector.MergePdfSorters.Count - 1 'Must do it this way since we need the index
                        ' The property is matched by display name and the first match wins. A
                        ' missing property or null value leaves that key as an empty string, which
                        ' sorts ahead of non-empty keys in ascending order.
                        Dim parentProeprty = AttachmentsAndParent.AllParentsProperties.FirstOrDefault(Function(Prop) Prop.Def.DispName = attachmentCollector.MergePdfSorters(i).PropertyDefinition.DispName)
                        If parentProeprty IsNot Nothing AndAlso parentProeprty.Val IsNot Nothing Then
                            Select Case i
                                Case 0
                                    ' Upper-casing makes the sort ignore case, so "abc" and "ABC"
                                    ' compare equal.
                                    sortBy0 = parentProeprty.Val.ToString.ToUpper()
                                Case 1
                                    sortBy1 = parentProeprty.Val.ToString.ToUpper()
                                Case 2
                                    sortBy2 = parentProeprty.Val.ToString.ToUpper()
                                Case 3
                                    sortBy3 = parentProeprty.Val.ToString.ToUpper()
                                Case 4
                                    sortBy4 = parentProeprty.Val.ToString.ToUpper()
                                Case Else
                            End Select
                        End If
                    Next

                    ' Every file of the same parent gets identical keys, because the keys come
                    ' from the parent's properties and not from the attachment.
                    pdfsToMerge.Add(New PdfToMerge(attachmentFullFileName, {sortBy0, sortBy1, sortBy2, sortBy3, sortBy4}))

                Next
            Next

            If pdfsToMerge.Count > 0 Then
                Dim sortedPdfsToMerge As IEnumerable(Of PdfToMerge) = Enumerable.Empty(Of PdfToMerge)
                Select Case attachmentCollector.SortOrder
                    Case Enums.SortOrder.Ascending
                        ' OrderBy and ThenBy are stable, so files with equal keys keep their
                        ' collection order: parent order first, then attachment order within a
                        ' parent.
                        sortedPdfsToMerge = pdfsToMerge.OrderBy(Function(x) x.SortBy0) _
                                           .ThenBy(Function(x) x.SortBy1) _
                                           .ThenBy(Function(x) x.SortBy2) _
                                           .ThenBy(Function(x) x.SortBy3) _
                                           .ThenBy(Function(x) x.SortBy4) _
                                           .ToArray
                    Case Enums.SortOrder.Descending
                        ' OrderByDescending and ThenByDescending are also stable, so ties keep
                        ' collection order rather than being reversed.
                        sortedPdfsToMerge = pdfsToMerge.OrderByDescending(Function(x) x.SortBy0) _
                                           .ThenByDescending(Function(x) x.SortBy1) _
                                           .ThenByDescending(Function(x) x.SortBy2) _
                                           .ThenByDescending(Function(x) x.SortBy3) _
                                           .ThenByDescending(Function(x) x.SortBy4) _
                                           .ToArray
                End Select
                PdfService.MergedPDFs(mergedPdfName, sortedPdfsToMerge.Select(Function(s) s.FileFullName).ToList)
                ' After a merge the clipboard holds only the merged file, and the individual
                ' attachment paths are dropped.
                toClipBoard.Clear()
                toClipBoard.Add(mergedPdfName)
            End If
        End If
    End Sub
#End Region

#Region "Read"
    ''' <summary>
    ''' Gets all file association links for the selected parent files, including hidden links if specified.
    ''' </summary>
    ''' <param name="parentFiles">Enumerable of parent files for which to retrieve attachments.</param>
    ''' <param name="includeHidden">Indicates whether to include hidden attachments.</param>
    ''' <returns>An IEnumerable of <see cref="FileAssocLite"/> representing the attachments.</returns>
    ''' <remarks>
    ''' This method retrieves file association links from the Vault service. It checks for null or empty parent files
    ''' and filters out non-null attachments.
    ''' </remarks>
    Public Function GetFileAssociationLiteAttachements(parentFiles As IEnumerable(Of IEntity),
                                                       includeHidden As Boolean) As IEnumerable(Of FileAssocLite)
        ' A Nothing or empty input returns an empty sequence without a service call. Null
        ' associations returned by the service are filtered out.
        If parentFiles IsNot Nothing AndAlso parentFiles.Any Then
            Return GetFileAssociationLites(parentFiles, Nothing, includeHidden, False, False, True, True, False, True).Where(Function(x) x IsNot Nothing).ToArray
        Else
            Return Enumerable.Empty(Of FileAssocLite)
        End If

    End Function

    ''' <summary>
    ''' Gets the associated file attachments for the selected files.
    ''' </summary>
    ''' <param name="parentFiles">Enumerable of parent files for which to retrieve attachments.</param>
    ''' <param name="includeHidden">Indicates whether to include hidden attachments.</param>
    ''' <returns>An enumerable of <see cref="FileIteration"/> containing the attachments.</returns>
    ''' <remarks>
    ''' This method retrieves the latest file attachments based on the provided parent files. It handles
    ''' the conversion of file associations to file iterations and removes duplicates if necessary.
    ''' </remarks>
    Public Function GetFileAttachments(parentFiles As IEnumerable(Of IEntity), includeHidden As Boolean) As IEnumerable(Of FileIteration)
        ' Several parents can share one attachment, so an id can appear more than once here.
        Dim attachmentIds As IEnumerable(Of Long) = GetFileAssociationLiteAttachements(parentFiles, includeHidden).ToArray.ToFileIds
        If attachmentIds.Any Then
            ' GetLatestFilesByIds returns the latest version of each attachment, not necessarily
            ' the iteration that was associated.
            Dim attachments = Connection.WebServiceManager.DocumentService.GetLatestFilesByIds(attachmentIds).ToFileIterations
            attachments.RemoveDuplicates
            Return attachments
        End If
        Return Enumerable.Empty(Of FileIteration)
    End Function


    ''' <summary>
    ''' Gets the associated item attachments for the selected items.
    ''' </summary>
    ''' <param name="items">Enumerable of items for which to retrieve attachments.</param>
    ''' <returns>An enumerable of <see cref="IEntity"/> containing the attachments.</returns>
    ''' <remarks>
    ''' This method retrieves attachments for the specified items and returns them as an enumerable of
    ''' <see cref="IEntity"/>. It processes the attachment arrays and extracts file IDs for further
    ''' retrieval of file iterations.
    ''' </remarks>
    Public Function GetItemAttachments(items As IEnumerable(Of IEntity)) As IEnumerable(Of IEntity)
        ' Items with no attachments come back with a null AttmtArray, which the filter below
        ' skips.
        Dim itemAttamentsArray As ItemAttmt() = Connection.WebServiceManager.ItemService.GetAttachmentsByItemIds(items.ToIds)
        If itemAttamentsArray IsNot Nothing AndAlso itemAttamentsArray.Any Then
            Dim attachments As Long() = itemAttamentsArray.Where(Function(x) x.AttmtArray IsNot Nothing).SelectMany(Function(x) x.AttmtArray.Select(Function(x2) x2.FileId)).ToArray
            If attachments.Any Then
                Dim fileIterations = Connection.WebServiceManager.DocumentService.GetLatestFilesByIds(attachments).ToFileIterations
                fileIterations.RemoveDuplicates()
                Return fileIterations.ToArray
            End If
        End If
        Return Enumerable.Empty(Of IEntity)
    End Function

    ''' <summary>
    ''' Gets the associated ChangeOrder attachments for the selected items.
    ''' </summary>
    ''' <param name="changeOrder">The change order for which to retrieve attachments.</param>
    ''' <returns>An enumerable of <see cref="IEntity"/> containing the attachments.</returns>
    ''' <remarks>
    ''' This method retrieves attachments related to the specified change order and returns them as
    ''' an enumerable of <see cref="IEntity"/>. It processes the change order groups and checks
    ''' for attachment IDs before retrieving the corresponding file iterations.
    ''' </remarks>
    Public Function GetChangeOrderAttachments(changeOrder As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.ChangeOrder) As IEnumerable(Of IEntity)
        ' The change order's EntityIterationId is passed as the change order id.
        Dim changeOrderGroup As ChangeOrderGrp = Connection.WebServiceManager.ChangeOrderService.GetChangeOrderGroupByChangeOrderId(changeOrder.EntityIterationId)
        If changeOrderGroup.AttmtIdArray IsNot Nothing AndAlso changeOrderGroup.AttmtIdArray.Any Then
            ' Unlike the file and item paths, this fetches the exact attached file ids rather than
            ' their latest versions, and it does not remove duplicates.
            Return Connection.WebServiceManager.DocumentService.GetFilesByIds(changeOrderGroup.AttmtIdArray.Select(Function(x) x).ToArray).ToFileIterations
        End If
        Return Enumerable.Empty(Of IEntity)
    End Function


    ''' <summary>
    ''' Gets the file attachment relations for the selected entities.
    ''' </summary>
    ''' <param name="selectedEntities">The selected entities for which to retrieve attachments.</param>
    ''' <param name="validateState">Indicates whether to validate the state of the attachments.</param>
    ''' <param name="validateRevision">Indicates whether to validate the revision of the attachments.</param>
    ''' <returns>A list of <see cref="AttachmentRelation"/> containing the parent entities and their attachments.</returns>
    ''' <remarks>
    ''' This method retrieves file attachment relations based on the selected entities, validating
    ''' their state and revision as specified. It constructs relations between parent files and their
    ''' attachments based on the provided parameters.
    ''' </remarks>
    Public Function GetFileAttachmentRelations(selectedEntities As IEnumerable(Of IEntity),
                                               validateState As Boolean,
                                               validateRevision As Boolean) As List(Of AttachmentRelation)
        ' Hidden associations are always included here.
        Dim fileAssocLiteArray As List(Of FileAssocLite) = GetFileAssociationLiteAttachements(selectedEntities, True).ToList()
        Dim parentFileRelationship As New List(Of AttachmentRelation)
        If Not fileAssocLiteArray.IsNullOrEmpty() Then

            ' One batch call fetches every attachment, so the loop below only does in-memory
            ' lookups.
            Dim attachmentFileIterations = Connection.WebServiceManager.DocumentService.GetLatestFilesByIds(fileAssocLiteArray.ToFileIds).ToFileIterations()

            ' Each association is matched to its attachment by either CldFile or CldFileIter, and
            ' First throws if neither matches.
            For Each fileAssocLite As FileAssocLite In fileAssocLiteArray

                'Get the actual atachment
                Dim attachmentFileIteration As FileIteration = attachmentFileIterations.First(Function(f) f.EntityIterationId = fileAssocLite.CldFileId)

                ' Every association was fetched for selectedEntities, so its ParFile is expected
                ' among them; First throws otherwise.
                Dim parent As IEntity = selectedEntities.First(Function(f) f.EntityIterationId = fileAssocLite.ParFileId)
                ' AndAlso binds tighter than OrElse, so a design-visualization file whose
                ' extension contains DWF (.dwf or .dwfx) always passes. Any other attachment must
                ' match the parent's revision.
                If validateRevision AndAlso (attachmentFileIteration.FileClassification = FileClassification.DesignVisualization AndAlso IO.Path.GetExtension(attachmentFileIteration.EntityName).ToUpper.Contains("DWF") OrElse IsSameRevision(attachmentFileIteration, parent)) = False Then
                    Continue For
                ElseIf validateState AndAlso (attachmentFileIteration.FileClassification = FileClassification.DesignVisualization AndAlso IO.Path.GetExtension(attachmentFileIteration.EntityName).ToUpper.Contains("DWF") OrElse IsSameState(attachmentFileIteration, parent, Nothing)) = False Then
                    Continue For
                End If

                'Add it to the list
                Dim attachmentRelation = parentFileRelationship.FirstOrDefault(Function(f) f.Parent.EntityIterationId = fileAssocLite.ParFileId)
                ' A parent entry is created on its first surviving attachment, so parents whose
                ' attachments were all filtered out do not appear in the result.
                If attachmentRelation Is Nothing Then
                    parentFileRelationship.Add(New AttachmentRelation With {.Parent = parent, .Attachments = {attachmentFileIteration}.ToList})
                Else
                    attachmentRelation.Attachments.Add(attachmentFileIteration)
                End If
            Next
        End If
        ' The result is never Nothing; it is empty when there are no associations or none pass
        ' validation.
        Return parentFileRelationship
    End Function

#End Region

End Class
End Namespace
