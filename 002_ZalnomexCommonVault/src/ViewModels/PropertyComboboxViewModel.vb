' Backs a property combobox by holding its item list, selected item and flags, and fills them from
' a Vault entity's property. Initialize clears the items and loads the property's list values. It
' takes these from the server, looked up by display name and the entity's class, or from a
' supplied PropDefInfo. It then appends the entity's current value if it is not already listed and
' selects it. Every selection goes through SelectedItemId, which adds an item for an unknown Id
' before pointing SelectedItem at the match. The validation rule is applied to the parent control
' last.
Imports System.ComponentModel
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
Public Class PropertyComboboxViewModel
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Property Items As New ObjectModel.ObservableCollection(Of ComboboxItem)
    Public Property SelectedItem As ComboboxItem
    Public Property IsReadOnly As Boolean = False
    Public Property IsEditable As Boolean = True
    Public Property IsEnabled As Boolean = True

    ''' <summary>
    ''' The parent VaultPropertyCombobox View.
    ''' </summary>
    Public Property ParentCombobox As PropertyCombobox

    Private Property VaultService As VaultService = VaultService.Instance


#Region "Initialize"

    ''' <summary>
    ''' The order matters: list values and their default selection load first, and the entity's
    ''' stored value then overrides that selection. If a PropDefInfo is passed but no PropInst is
    ''' found, no list values are loaded. Without an entity, the items stay empty and SelectedItem
    ''' is cleared.
    ''' </summary>
    Public Sub Initialize(ByVal VaultPropertyCombobox As PropertyCombobox, ByVal ent As IEntity, ByVal propertyName As String, ByVal inputValidationRule As InputValidationRule, Optional ByVal propinst As PropInst = Nothing, Optional ByVal propDefInfo As PropDefInfo = Nothing)
        ParentCombobox = VaultPropertyCombobox

        ' Reset everything
        Items.Clear()

        If ent IsNot Nothing Then
            ' Get the PropInst
            If propinst Is Nothing Then
                propinst = VaultService.GetPropertyValue(ent, propertyName)
            End If

            ' Add initial items
            If propDefInfo Is Nothing Then
                ' Add items from the vault
                AddListValues(propertyName, ent.EntityClass.ServerId)

            Else
                ' Add items from the PropDefInfo
                If propinst IsNot Nothing Then
                    AddListValues(propinst.ToPropertyDefinition, propDefInfo)
                End If
            End If

            ' Add the current value of the entity to the list
            If propinst IsNot Nothing AndAlso propinst.Val IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(propinst.Val.ToString) Then
                Dim newItem = New ComboboxItem(propinst.Val, propinst.Val.ToString, Nothing)

                ' An item is added only when no list value already has the same Id, so a stored
                ' value that is also a list entry appears once.
                If Not Items.Any(Function(x) x.Id = newItem.Id) Then
                    Items.Add(newItem)

                End If
                SelectedItemId = newItem.Id
            End If

        Else
            SelectedItem = Nothing
        End If

        ' Set the validationrule
        StringService.SetInputValidationRule(VaultPropertyCombobox.PropertyCombobox, inputValidationRule)
    End Sub


    Public Sub AddItems(ByVal items As IEnumerable(Of ComboboxItem))
        For Each item In items
            Me.Items.Add(item)
        Next
    End Sub

    Public Sub AddItems(ByVal items As IEnumerable(Of String))
        For Each item In items
            Me.Items.Add(New ComboboxItem(item, item, item))
        Next
    End Sub

    Private Sub AddListValues(ByVal propertyName As String, ByVal entityClassId As String)
        ' The definition is found by display name, and First throws if no definition in that class
        ' has the name. The info lookup asks for that single Id and takes the first result.
        Dim propertyDefinition As PropDef = VaultService(entityClassId).First(Function(x) x.DispName = propertyName)
        Dim propertyDefinitionInfo As PropDefInfo = VaultService.Connection.WebServiceManager.PropertyService.GetPropertyDefinitionInfosByEntityClassId(entityClassId, {propertyDefinition.Id}).First
        AddListValues(propertyDefinition, propertyDefinitionInfo)
    End Sub

    Private Sub AddListValues(ByVal propertyDefinition As PropDef, ByVal propertyDefinitionInfo As PropDefInfo)
        If propertyDefinitionInfo.ListValArray IsNot Nothing AndAlso propertyDefinitionInfo.ListValArray.Any Then
            ' Values are sorted by their text, so numeric lists sort as strings, for example "10"
            ' before "9".
            For Each listValue In propertyDefinitionInfo.ListValArray.OrderBy(Function(x) x.ToString)
                Me.Items.Add(New ComboboxItem(listValue, listValue.ToString, Nothing))
            Next

            ' Set the default value (if any)
            If Not String.IsNullOrEmpty(propertyDefinition.DfltVal) Then
                For Each listValue In propertyDefinitionInfo.ListValArray
                    ' The default is compared with Equals against the raw list value, so it
                    ' matches only a list value that equals the DfltVal string. The match is then
                    ' selected by its text.
                    If listValue.Equals(propertyDefinition.DfltVal) Then
                        SelectedItemId = listValue.ToString
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

#End Region


#Region "SelectedItemId"

    Private Property _selectedItemId As String

    Public Property SelectedItemId As String
        Get
            Return _selectedItemId
        End Get

        Set(value As String)
            _selectedItemId = value

            ' Add the currrent value to the list if it's not in the list yet
            If Not Items.Any(Function(x) x.Id = _selectedItemId) Then
                Me.Items.Add(New ComboboxItem(_selectedItemId, _selectedItemId, Nothing))
            End If

            SelectedItem = Items.FirstOrDefault(Function(x) x.Id = value)
        End Set
    End Property

#End Region

End Class
End Namespace
