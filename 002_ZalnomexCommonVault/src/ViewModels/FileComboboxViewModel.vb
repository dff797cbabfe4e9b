' Fills the combobox's Entities list with Vault files and keeps one Entity wrapper with its small
' shell icon per file master id in PreviousEntities, so icons are requested only for files not met
' before. Web-service File objects and whole folders are turned into file iterations and passed to
' the FileIteration overload. That overload does all of the caching and adding. A folder can be
' given by object or by path, and the files linked to it can be included.
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Utils
Imports ACW = Autodesk.Connectivity.WebServices
Imports ADSK = Autodesk.DataManagement.Client.Framework.Vault
Imports ADSKD = Autodesk.DataManagement.Client.Framework
Imports RC = Zalnomex.Common
Imports RCM = Zalnomex.Common.Models
Imports RCU = Zalnomex.Common.Utils
Imports RCV = Zalnomex.Common.Vault
Imports RCVM = Zalnomex.Common.Vault.Models
Imports RCVU = Zalnomex.Common.Vault.Utils

Namespace ViewModels
    Public Class FileComboboxViewModel
        Inherits EntityComboboxBaseViewModel

#Region "Method"

        Public Overloads Sub AddFiles(ents As IEnumerable(Of ACW.File))
            AddFiles(ents.ToFileIterations)
        End Sub

        Public Overloads Sub AddFiles(ents As IEnumerable(Of ADSK.Currency.Entities.FileIteration))
            ' Files already cached are added before new ones, so the input order can change: for
            ' input [A new, B cached], Entities receives B and then A.
            Dim cachedEnts = (From x In ents
                        Where PreviousEntities.ContainsKey(x.EntityMasterId)).ToArray
            Dim newEnts = (From x In ents
                        Where Not PreviousEntities.ContainsKey(x.EntityMasterId)).ToArray
            For Each cachedEnt In cachedEnts
                Entities.Add(PreviousEntities(cachedEnt.EntityMasterId).First)
            Next
            If newEnts.Any Then
                ' The icons for all uncached files are fetched in one call, and the small size
                ' matches the other combobox view models.
                Dim newEntsIcons = VaultService.GetEntityIcons(newEnts, ADSKD.Currency.ShellIconSize.Small)
                For Each newEntsIcon In newEntsIcons
                    ' Two input iterations can share one master id. The first creates the cache
                    ' entry and the second reuses it, which stops Dictionary.Add throwing on a
                    ' duplicate key.
                    If Not PreviousEntities.ContainsKey(newEntsIcon.Key.EntityMasterId) Then
                        PreviousEntities.Add(newEntsIcon.Key.EntityMasterId,
                                             New RCVM.Entity() {New RCVM.Entity(newEntsIcon.Key, newEntsIcon.Value, Nothing)})
                    End If
                    ' Each cache value is an array, and its first element is the wrapper shown in
                    ' the list.
                    Entities.Add(PreviousEntities(newEntsIcon.Key.EntityMasterId).First)
                Next
            End If
        End Sub

        Public Overloads Sub AddFiles(folder As ACW.Folder, includeLinked As Boolean)
            ' This returns only the latest files that sit directly in the folder. Linked files are
            ' appended below.
            Dim res = VaultService.Connection.WebServiceManager.DocumentService.GetLatestFilesByFolderId(folder.Id, False).ToList
            If includeLinked Then
                'add linked files
                Dim links = VaultService.Connection.WebServiceManager.DocumentService.GetLinksByParentIds(folder.Id.ToSingleArray, "FILE".ToSingleArray)
                ' A null or empty link result skips the second lookup, leaving only the folder's
                ' own files.
                If links IsNot Nothing AndAlso links.Any Then
                    Dim linkedFiles = VaultService.Connection.WebServiceManager.DocumentService.GetLatestFilesByIds(links.Select(Function(x) x.ToEntId).ToArray)
                    res.AddRange(linkedFiles)
                End If
            End If
            ' A file that is both in the folder and linked to it gets the same master id, so the
            ' cache lets both copies share one wrapper.
            AddFiles(res.ToArray)
        End Sub

        Public Overloads Sub AddFiles(folderPath As String, includeLinked As Boolean)
            ' The path is resolved to a folder object. Then the folder overload does the rest.
            Dim currentFolder = VaultService.Connection.WebServiceManager.DocumentService.GetFolderByPath(folderPath)
            AddFiles(currentFolder, includeLinked)
        End Sub

#End Region

    End Class

End Namespace
