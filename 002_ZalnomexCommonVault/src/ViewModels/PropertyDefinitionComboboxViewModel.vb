' Backs a combobox of Vault property definitions and the list values of the chosen definition.
' Definitions come either from one entity class or from all active definitions. They are sorted by
' display name and appended to PropertyDefinitions. A selection can be made by display name, by Id
' or by passing the definition itself. The first two look it up in the loaded list, and all three
' end in the SelectedPropertyDefinition setter, which reloads SelectedPropertyDefinitionListValues
' from the property service.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports Autodesk.Connectivity.WebServices
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Services
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties
Imports Autodesk.DataManagement.Client.Framework.Vault.Settings

Namespace ViewModels
Public Class PropertyDefinitionComboboxViewModel
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Public Property EntityClassId As String

    Public Property PropertyDefinitions As ObservableCollection(Of PropDef) = New ObservableCollection(Of PropDef)
    Public Property SelectedPropertyDefinitionListValues As ObservableCollection(Of Object) = New ObservableCollection(Of Object)

    Private Property VaultService As VaultService = VaultService.Instance
    Private Property _selectedPropertyDefinition As PropDef
    Public Property IsReadOnly As Boolean = True

    Public Sub LoadDefinitions(entityClassId As String)
        Me.EntityClassId = entityClassId
        Dim definitions = VaultService.PropertyDefinitions(entityClassId)
        ' Items are appended without clearing, so calling a load method twice lists each
        ' definition twice.
        definitions.OrderBy(Function(x) x.DispName).ToList.ForEach(Sub(x) Me.PropertyDefinitions.Add(x))
    End Sub

    Public Sub LoadAllDefinitions()
        ' With no entity class set, selecting a definition later loads no list values.
        Me.EntityClassId = String.Empty
        Dim definitions = VaultService.AllPropertyDefinitions.Where(Function(x) x.IsAct)
        definitions.OrderBy(Function(x) x.DispName).ToList.ForEach(Sub(x) Me.PropertyDefinitions.Add(x))
    End Sub

    Public Sub AddPropertyDefinitions(items As IEnumerable(Of PropDef))
        For Each item In items
            Me.PropertyDefinitions.Add(item)
        Next
    End Sub

    Public Property SelectedPropertyDefinitionName As String
        Set
            ' The first definition with a matching display name wins, and no match selects
            ' Nothing, which empties the list values.
            Me.SelectedPropertyDefinition = Me.PropertyDefinitions.FirstOrDefault(Function(x) x.DispName = Value)
        End Set
        Get
            Return Me.SelectedPropertyDefinition?.DispName
        End Get
    End Property

    Public Property SelectedPropertyDefinitionId As Long
        Set(value As Long)
            Me.SelectedPropertyDefinition = Me.PropertyDefinitions.FirstOrDefault(Function(x) x.Id = value)
        End Set
        Get
            ' 0 stands for no selection.
            Return If(Me.SelectedPropertyDefinition IsNot Nothing, Me.SelectedPropertyDefinition.Id, 0L)
        End Get
    End Property

    Public Property SelectedPropertyDefinition As PropDef
        Set
            Me._selectedPropertyDefinition = Value
            ' The list is cleared before every lookup so that values of a previous definition
            ' never remain, even when the new one has none.
            Me.SelectedPropertyDefinitionListValues.Clear()
            If Me._selectedPropertyDefinition IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(Me.EntityClassId) Then
                ' Info is requested for the single selected Id within the stored entity class, and
                ' only the first result is used.
                Dim propDefInfo = Me.VaultService.Connection.WebServiceManager.PropertyService.GetPropertyDefinitionInfosByEntityClassId(Me.EntityClassId, Me._selectedPropertyDefinition.Id.ToSingleArray).FirstOrDefault
                If propDefInfo IsNot Nothing AndAlso propDefInfo.ListValArray IsNot Nothing Then
                    ' Values are sorted as text, so numeric values 9 and 10 come out as 10, then
                    ' 9.
                    propDefInfo.ListValArray.OrderBy(Function(x) x.ToString).ToList.ForEach(Sub(x) Me.SelectedPropertyDefinitionListValues.Add(x))
                End If
            End If
        End Set
        Get
            Return Me._selectedPropertyDefinition
        End Get
    End Property

    Public Sub New()

    End Sub
End Class
End Namespace
