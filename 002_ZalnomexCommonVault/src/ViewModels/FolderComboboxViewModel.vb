' Adds Vault folders to the combobox's Entities list and caches a wrapper with a small shell icon
' per folder in PreviousEntities. Icons are fetched in one batch only for folders not seen before.
' Web-service folders and Entity wrappers are converted to Folder entities and routed to the first
' overload. For the first two overloads, null or empty input adds nothing.
Imports Zalnomex.Common.Vault.Utils
Imports ACW = Autodesk.Connectivity.WebServices
Imports ADSK = Autodesk.DataManagement.Client.Framework.Vault
Imports ADSKD = Autodesk.DataManagement.Client.Framework
Imports RC = Zalnomex.Common
Imports RCV = Zalnomex.Common.Vault
Imports RCVM = Zalnomex.Common.Vault.Models
Imports RCVU = Zalnomex.Common.Vault.Utils

Namespace ViewModels
    Public Class FolderComboboxViewModel
        Inherits EntityComboboxBaseViewModel
        Public Overloads Sub AddFolders(ents As IEnumerable(Of ADSK.Currency.Entities.Folder))
            If ents IsNot Nothing AndAlso ents.Any Then
                ' Only folders missing from the cache need an icon lookup.
                Dim newEnts = (From x In ents
                        Where Not PreviousEntities.ContainsKey(x.EntityIterationId)).ToArray
                If newEnts.Any Then
                    Dim newEntsIcons = VaultService.GetEntityIcons(newEnts, ADSKD.Currency.ShellIconSize.Small)
                    For Each newEntsIcon In newEntsIcons
                        PreviousEntities.Add(newEntsIcon.Key.EntityIterationId, New RCVM.Entity() {New RCVM.Entity(newEntsIcon.Key, newEntsIcon.Value)})
                    Next
                End If

                ' Every input folder is added, cached or new, in input order.
                For Each ent In ents
                    Entities.Add(PreviousEntities(ent.Id).First)
                Next
            End If

        End Sub

        Public Overloads Sub AddFolders(ents As IEnumerable(Of ACW.Folder))
            If ents IsNot Nothing AndAlso ents.Any Then
                Dim res = ents.ToFolders
                AddFolders(res)
            End If
        End Sub

        Public Overloads Sub AddFolders(ents As IEnumerable(Of RCVM.Entity))
            ' DirectCast throws InvalidCastException if any wrapper holds something other than a
            ' Folder.
            AddFolders(ents.Select(Function(x) DirectCast(x.Entity, ADSK.Currency.Entities.Folder)).ToArray)
        End Sub

    End Class

End Namespace
