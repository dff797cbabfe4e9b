' Reads linked-folder definitions from an XML file by scanning its lines as plain text, resolves
' the Vault paths found there to folder entities and pairs each folder with its display name. It
' also reads, creates and updates links between Vault entities, and lets the user pick files from
' Vault or from disk. GetLinkedFolderPaths feeds GetLinkedFolders, which feeds
' GetLinkedFoldersAndDisplayNames, and each of them opens the file again through ToStaticPath.
' LinkFiles and LinkFileFromDisk only return entities as IEnumerable(Of IEntity), which is the
' type LinkEntities accepts as its targets. All Vault calls go through the class's shared
' Connection.
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework
Imports Autodesk.DataManagement.Client.Framework.Forms.Library
Imports Autodesk.DataManagement.Client.Framework.Forms.Settings
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Settings
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Settings
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Library
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Results
Imports Autodesk.DataManagement.Client.Framework.Vault.ExtensionMethods
Imports Zalnomex.Common
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Utils
Imports System.Windows
Imports System.Runtime.InteropServices
Imports Folder = Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.Folder

Namespace Services
Partial Public Class VaultService

#Region "Public Functions"
    ''' <summary>
    ''' Sends every link id and its property values in one UpdateLinkProperties call. Both arrays
    ''' are built by enumerating the same unmodified dictionary, so the n-th id lines up with the
    ''' n-th property array. An empty dictionary makes no call, and any failure is rethrown as a
    ''' plain Exception that carries only the message text.
    ''' </summary>
    Public Sub SetPropertyValues(ByRef ents As Dictionary(Of Lnk, Dictionary(Of PropDef, Object)))
        If ents.Any Then
            Try
                Connection.WebServiceManager.DocumentServiceExtensions.UpdateLinkProperties(
                    ents.Select(Function(x) x.Key.Id).ToArray,
                    ents.Select(
                        Function(x)
                            ' Each link's inner dictionary becomes one PropInstParamArray, with
                            ' one PropInstParam per property definition id and value.
                            Dim props As New PropInstParamArray
                            props.Items =
                                x.Value.Select(
                                    Function(x2) New PropInstParam With {.PropDefId = x2.Key.Id, .Val = x2.Value}).ToArray
                            Return props
                        End Function).ToArray)
            Catch ex As Exception
                Throw New Exception("Error update link entity property(s): " & ex.Message.ToErrorDescription)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Đường dẫn trên vault của file xml
    ''' </summary>
    Public Function GetLinkedFolderPaths(xmlPathLinkedFolders As String) As List(Of String)
        Dim paths As New List(Of String)
        ' The path is converted by ToStaticPath before the existence check, and a missing file
        ' gives an empty list.
        xmlPathLinkedFolders = ToStaticPath(xmlPathLinkedFolders)
        If IO.File.Exists(xmlPathLinkedFolders) Then
            Dim contents = IO.File.ReadAllLines(xmlPathLinkedFolders)
            For i = 0 To contents.Count - 1
                Dim line = contents(i)

                ' Matching ignores case. A line counts only when it mentions vaultfolderpath and
                ' the line after it names the DocFolder type.
                If line.ToUpper.Contains("vaultfolderpath".ToUpper) AndAlso contents(i + 1).ToUpper.Contains("Connectivity.Explorer.Document.DocFolder".ToUpper) Then
                    Dim fromPosStart = line.IndexOf("$")
                    Dim fromPosEnd = InStrRev(line, """")

                    ' This reduces to fromPosEnd - fromPosStart - 1, where InStrRev gives the
                    ' 1-based position of the last quote. For x="$/A/B", '$' is at index 3,
                    ' InStrRev returns 9 and the length is 9, so count = 9-3-0-1 = 5, which gives
                    ' "$/A/B".
                    Dim count = line.Length - fromPosStart - (line.Length - fromPosEnd) - 1
                    Dim path = line.Substring(fromPosStart, count)
                    ' Only the escaped ampersand is decoded, and other XML entities are kept as
                    ' written.
                    path = path.Replace("&amp;", "&")
                    paths.Add(path)
                End If
            Next
        End If
        Return paths
    End Function

    ''' <summary>
    ''' Get linked folders by xml 
    ''' </summary>
    Public Function GetLinkedFolders(xmlPathLinkedFolders As String) As IEnumerable(Of Folder)
        Dim paths = GetLinkedFolderPaths(xmlPathLinkedFolders)
        If paths.Any Then
            'get folder by path(s)
            Dim vFolders = Connection.WebServiceManager.DocumentService.FindFoldersByPaths(paths.ToArray)
            Return vFolders.Where(Function(folder As Autodesk.Connectivity.WebServices.Folder) folder IsNot Nothing AndAlso folder.Name IsNot Nothing).Select(Function(folder As Autodesk.Connectivity.WebServices.Folder) New Folder(Connection, folder)).ToArray
        End If
        Return Enumerable.Empty(Of Folder)
    End Function

    ''' <summary>
    ''' Get linked folders
    ''' </summary>
    Public Function GetLinkedFoldersAndDisplayNames(xmlPathLinkedFolders As String) As Dictionary(Of Folder, String)
        Dim linkedFolders = GetLinkedFolders(xmlPathLinkedFolders)
        Dim linkedFoldersDictionay As New Dictionary(Of Folder, String)
        If linkedFolders.Any Then
            Dim contents = IO.File.ReadAllLines(ToStaticPath(xmlPathLinkedFolders))
            For Each f In linkedFolders
                For i = 0 To contents.Count - 1
                    ' Looks for the folder's full path, with its ampersands escaped, followed by a
                    ' closing quote. This means $/A does not match a line holding $/AB, because
                    ' "$/A"" does not occur in "$/AB"".
                    If contents(i).ToUpper.Contains((f.FullName.Replace("&", "&amp;") & """").ToUpper) AndAlso contents(i + 1).ToUpper.Contains("Connectivity.Explorer.Document.DocFolder".ToUpper) Then
                        ' Only NavigationContext lines are used, and the display name comes from
                        ' the line just before one of them.
                        If contents(i).Contains("<NavigationContext URI=") Then
                            Dim displayNameLine = contents(i - 1)
                            ' The +2 skips the '=' and the opening quote. For Name="Docs", '=' is
                            ' at 4, so the start is 6, InStrRev gives 11 and the length is 11, so
                            ' count = 11-6-0-1 = 4, which gives "Docs".
                            Dim fromPosStart = displayNameLine.IndexOf("=") + 2
                            Dim fromPosEnd = InStrRev(displayNameLine, """")

                            Dim count = displayNameLine.Length - fromPosStart - (displayNameLine.Length - fromPosEnd) - 1
                            Dim displayName = displayNameLine.Substring(fromPosStart, count)
                            ' A folder can match several lines, so keys are compared by EntityId
                            ' and the first display name found is kept.
                            If Not linkedFoldersDictionay.Keys.Any(Function(lf) lf.EntityId = f.EntityId) Then linkedFoldersDictionay.Add(f, displayName)
                        End If
                    End If
                Next
            Next
        End If
        Return linkedFoldersDictionay
    End Function

    Public Sub LinkEntities(parentEntity As IEntity, entitiesLinkTo As IEnumerable(Of IEntity))
        If entitiesLinkTo IsNot Nothing AndAlso entitiesLinkTo.Any Then
            ' Existing links from the parent's iteration to change orders, folders, files and
            ' items are fetched once, before the loop.
            Dim links = Connection.WebServiceManager.DocumentService.GetLinksByParentIds(
                    {parentEntity.EntityIterationId},
                    {"CO", "FLDR", "FILE", "ITEM"})

            For Each file In entitiesLinkTo
                ' A target is skipped when an existing link already points to its entity id or
                ' carries the same name. A different entity that shares a linked name is therefore
                ' skipped as well.
                If links Is Nothing OrElse Not links.Any(Function(lnk As Lnk) lnk.ToEntId = file.EntityId Or lnk.ToName = file.EntityName) Then
                    Try
                        ' The link goes from the parent iteration to the target's iteration, and
                        ' the target's entity class id is passed along with it.
                        Connection.WebServiceManager.DocumentService.AddLink(parentEntity.EntityIterationId,
                                                                         file.EntityClass.Id,
                                                                         file.EntityIterationId,
                                                                         Nothing)
                    Catch ex As Exception
                        ' A failed link shows a message box, and the loop goes on with the next
                        ' target.
                        Windows.MessageBox.Show(ex.Message.ToErrorDescription, "Error link", MessageBoxButton.OK, MessageBoxImage.Error)
                        Continue For
                    End Try
                End If
            Next
        End If
    End Sub

    Public Function LinkFiles(parentEntity As IEntity) As IEnumerable(Of IEntity)
        Try
            ' Opens the Vault selection dialog with multiple selection, a "Link" action button and
            ' only files as actionable entities. Its layout is persisted under the key
            ' "LinkFiles".
            Dim settings = New SelectEntitySettings
            settings.PersistenceKey = "LinkFiles"
            settings.MultipleSelect = True
            settings.ConfigureRevisions(False, False, False)
            settings.ConfigureActionButtons("Link", Nothing, Nothing, True)
            settings.DialogCaption = "Link to: " & parentEntity.EntityName
            settings.SelectionTextLabel = "File name: "
            settings.ClearTextBoxOnNonActionableEntity = True
            settings.ActionableEntityClassIds.AddRange({"FILE"})

            Dim selectEntity As SelectEntityResults = Autodesk.DataManagement.Client.Framework.Vault.Forms.Library.SelectEntity(Connection, settings)
            ' A cancelled dialog or an empty selection returns an empty sequence.
            If selectEntity IsNot Nothing AndAlso selectEntity.SelectedEntities.Any Then
                Return selectEntity.SelectedEntities
            End If
            Return Enumerable.Empty(Of IEntity)
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function LinkFileFromDisk(parentEntity As IEntity, importedFilesVaulTargetPath As String) As IEnumerable(Of IEntity)

        Try
            ' The dialog result is ignored. If the user cancels, FileNames is empty and the method
            ' returns an empty sequence.
            Dim openFileDialog As New Microsoft.Win32.OpenFileDialog() With {.Multiselect = True}
            openFileDialog.ShowDialog()
            If openFileDialog.FileNames.Any Then
                Dim addedFiles As New List(Of IEntity)()
                'Check file is already in inbox
                Dim flder = Connection.WebServiceManager.DocumentService.GetFolderByPath(importedFilesVaulTargetPath)
                Dim vFolder As New Folder(Connection, flder)
                For Each fileName In openFileDialog.FileNames
                    If IO.File.Exists(fileName) Then
                        ' The Vault path joins the folder and the local file name with "/". For
                        ' example, $/Inbox and C:\a\b.dwg give $/Inbox/b.dwg.
                        Dim valutFilePath = importedFilesVaulTargetPath & "/" & IO.Path.GetFileName(fileName)
                        Dim vFiles = Connection.WebServiceManager.DocumentService.FindLatestFilesByPaths(New String() {valutFilePath})
                        Dim vFile = vFiles.FirstOrDefault()
                        ' If any chosen file already exists at its Vault path, a warning is shown
                        ' and the method returns an empty sequence. Files added earlier in the
                        ' same loop stay in Vault but are not returned.
                        If vFile IsNot Nothing AndAlso vFile.Name IsNot Nothing Then
                            MessageBox.Show(String.Format("File already in inbox: {0}", valutFilePath), "Warning", MessageBoxButton.OK, MessageBoxImage.Information)
                            Return Enumerable.Empty(Of IEntity)()
                        Else
                            ' Each file is added to the target folder with a comment that records
                            ' its local source path.
                            Dim addedFile = Connection.FileManager.AddFile(vFolder,
                                                                           "Added from disk: " & fileName,
                                                                           Nothing,
                                                                           Nothing,
                                                                           Nothing,
                                                                           False,
                                                                           fileName.ToFilePathAbsolute)
                            addedFiles.Add(addedFile)
                        End If
                    End If
                Next
                Return addedFiles.ToArray
            Else
                Return Enumerable.Empty(Of IEntity)()
            End If
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Get linked files, items, folder, changeorders
    ''' </summary>
    Public Function GetLinkedEntities(parentEntity As IEntity) As IEnumerable(Of IEntity)
        ' Collects every entity linked from the parent iteration, across files, items, folders,
        ' change orders and custom objects.
        Dim result As New List(Of IEntity)
        'get linked files
        Dim links = Connection.WebServiceManager.DocumentService.GetLinksByParentIds(
                    {parentEntity.EntityIterationId},
                    {"FILE", "ITEM", "FLDR", "CO", "CUSTENT"})
        If (links IsNot Nothing AndAlso links.Any) Then
            '0. Get links by group
            Dim linksGroups = (From link As Lnk In links
                               Group link By link.ToEntClsId Into Group).Select(Function(gr) gr.Group).ToList

            For Each linkGroup In linksGroups
                '1. Get groups FileIterations/Items/Folders...
                Dim groupEntityIds = linkGroup.Select(Function(x) x.ToEntId)
                ' Items and files are looked up by iteration id, while folders, change orders and
                ' custom objects are looked up by entity id. ToEntId is passed to each call
                ' unchanged, and a class id that is not listed adds nothing.
                Select Case linkGroup.First.ToEntClsId
                    Case "ITEM"
                        '2. For each group entities IDs => Get Entities
                        result.AddRange(Connection.ItemManager.GetItemsByIterationId(groupEntityIds).Values.ToArray)
                    Case "FILE"
                        '2. For each group entities IDs => Get Entities
                        result.AddRange(Connection.FileManager.GetFilesByIterationIds(groupEntityIds).Values.ToArray)
                    Case "FLDR"
                        '2. For each group entities IDs => Get Entities
                        result.AddRange(Connection.FolderManager.GetFoldersByIds(groupEntityIds).Values.ToArray)
                    Case "CO"
                        '2. For each group entities IDs => Get Entities
                        result.AddRange(Connection.ChangeOrderManager.GetChangeOrdersByIds(groupEntityIds).Values.ToArray)
                    Case "CUSTENT"
                        '2. For each group entities IDs => Get Entities
                        result.AddRange(Connection.CustomObjectManager.GetCustomObjectsByIds(groupEntityIds).Values.ToArray)
                End Select
            Next
        End If
        Return result.ToArray
    End Function
#End Region

End Class
End Namespace
