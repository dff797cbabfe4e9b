' Adds Vault item revisions to the combobox's Entities list. Items and revisions passed in
' directly are wrapped without icons and added every time, with no caching. The search overload
' caches its results, with icons, in PreviousEntities under the condition's name.
Imports Zalnomex.Common.Vault.Utils
Imports ACW = Autodesk.Connectivity.WebServices
Imports ADSK = Autodesk.DataManagement.Client.Framework.Vault
Imports ADSKD = Autodesk.DataManagement.Client.Framework
Imports RCV = Zalnomex.Common.Vault
Imports RCVM = Zalnomex.Common.Vault.Models
Imports RCVU = Zalnomex.Common.Vault.Utils

Namespace ViewModels
    Public Class ItemComboboxViewModel
        Inherits EntityComboboxBaseViewModel
        ''' <summary>
        ''' Items are added in the order given, and duplicates are kept.
        ''' </summary>
        Public Overloads Sub AddItems(items As IEnumerable(Of RCVM.Entity))
            For Each item In items
                Entities.Add(item)
            Next
        End Sub

        Public Overloads Sub AddItems(items As IEnumerable(Of ACW.Item))
            ' Each web-service item is converted to an item revision and then wrapped. No icon is
            ' fetched on this path.
            AddItems(items.Select(Function(x) New RCVM.Entity(x.ToItemRevision)).ToArray)
        End Sub

        Public Overloads Sub AddItems(items As IEnumerable(Of ADSK.Currency.Entities.ItemRevision))
            AddItems(items.Select(Function(x) New RCVM.Entity(x)).ToArray)
        End Sub

        Public Overloads Sub AddItems(searchCondition As RCVM.SearchConditionList)
            ' The cache key is only the condition's name. A second condition with the same name
            ' returns the first condition's results without searching again.
            If Not PreviousEntities.ContainsKey(searchCondition.Name) Then
                Dim newEntsIcons = VaultService.GetEntityIcons(VaultService.FindEntities(searchCondition, False, Nothing, Nothing), ADSKD.Currency.ShellIconSize.Small)
                PreviousEntities.Add(searchCondition.Name, newEntsIcons.Select(Function(x) New RCVM.Entity(x.Key.ToItemRevision, x.Value)).ToArray)
            End If
            ' The cached array is added whether it was just built or found, so repeated calls add
            ' the same wrappers again.
            AddItems(PreviousEntities(searchCondition.Name))
        End Sub

    End Class

End Namespace
