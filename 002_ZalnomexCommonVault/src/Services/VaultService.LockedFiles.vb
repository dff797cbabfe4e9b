' Narrows the folder-to-property-value map from GetFoldersPdefValues to the folders that are
' locked or whose entry fails PdefsSupported.
Imports ACW = Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities

Namespace Services
    Partial Public Class VaultService


#Region "Locked file"
        Public Function GetFoldersWithFilesLockedByOtherUsers(Optional folderfilter As IEnumerable(Of Folder) = Nothing, Optional fileFilter As IEnumerable(Of ACW.File) = Nothing, Optional pdefFilter As IEnumerable(Of ACW.PropDef) = Nothing, Optional propFilter As Properties = Nothing) As Dictionary(Of Folder, Dictionary(Of ACW.PropDef, Object))


            Dim dict = GetFoldersPdefValues(folderfilter, pdefFilter, propFilter)

            ' Either condition keeps an entry, so an unlocked folder is still returned when
            ' PdefsSupported is false; ToDictionary then rebuilds the map from the kept pairs.
            dict = dict.Where(Function(ent)
                                  Return CBool(DirectCast(ent.Key, Folder).Locked OrElse Not PdefsSupported(ent))
                              End Function).ToDictionary(Function(x) x.Key, Function(d) d.Value)

            Return dict
        End Function
#End Region

    End Class
End Namespace
