' Builds the property view models shown for one data card column of a Vault entity. Assigning
' DataCardColumn runs LoadProperties. LoadProperties reads SelectedEntityProperties, whose getter
' fetches the entity's property instances and definition infos from the Vault property service on
' first access and caches them. Vault combo boxes that have a binding order are then linked
' through ListBindingService. Entity must be set before DataCardColumn.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.Connectivity.WebServices
Imports PropertyChanged
Imports Zalnomex.Common.Vault.Views.Controls
Imports Zalnomex.Common.Utils.ExtensionMethods
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Utils.ExtensionMethods
Imports Zalnomex.Extension.iTools.Models

Namespace ViewModels
    Public Class DataCardPropertiesViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        Public Property Entity As IEntity
        Public Property Items As ObservableCollection(Of DataCardPropertyViewModel) = New ObservableCollection(Of DataCardPropertyViewModel)
        Private Property _dataCardColumn As DataCardColumnBase
        Public Property DataCardColumn As DataCardColumnBase
            Get
                Return _dataCardColumn
            End Get
            Set
                ' Every assignment rebuilds Items, so a new column replaces the previous list.
                _dataCardColumn = Value
                LoadProperties()
            End Set
        End Property
        Public Property SelectedEntityPropertyDefinitionInformations As IEnumerable(Of PropDefInfo) = Enumerable.Empty(Of PropDefInfo)()


        Public Property SelectedEntityProperties As IEnumerable(Of PropInst)
            Get
                ' Fetched once per view model, then reused by later reloads until the setter
                ' replaces it.
                If _selectedEntityProperties Is Nothing Then
                    With VaultService.Instance
                        _selectedEntityProperties = .Connection.WebServiceManager.PropertyService.GetProperties(Entity.EntityClass.ServerId, {Entity.EntityIterationId}, .PropertyDefinitions(Entity.EntityClass.ServerId).ToIds)
                        ' The definition infos are loaded as a side effect of reading the
                        ' properties.
                        SelectedEntityPropertyDefinitionInformations = .Connection.WebServiceManager.PropertyService.GetPropertyDefinitionInfosByEntityClassId(Entity.EntityClass.ServerId, Nothing)
                    End With

                End If
                Return _selectedEntityProperties
            End Get
            Set
                _selectedEntityProperties = Value
            End Set
        End Property
        Public Sub New(ByVal entity As IEntity, ByVal column As DataCardColumnBase)
            ' Must come before the column assignment, because that assignment loads properties
            ' through Entity.
            Me.Entity = entity
            Me.DataCardColumn = column
        End Sub
        Public Sub LoadProperties()
            ' Clearing first keeps a reload from duplicating items.
            Items.Clear()

            Dim comboboxControlViewModels As New List(Of DataCardPropertyViewModel)

            For Each prop In DataCardColumn.DataCardProperties
                If TypeOf prop Is DataCardPropertyBase Then
                    ' Arguments are evaluated left to right, so reading SelectedEntityProperties
                    ' fills the definition infos before they are passed.
                    Dim dataCardPropertyViewModel = New DataCardPropertyViewModel(Entity, SelectedEntityProperties, SelectedEntityPropertyDefinitionInformations, prop)
                    Items.Add(dataCardPropertyViewModel)

                    If TypeOf prop Is DataCardPropertyVaultComboBox AndAlso prop.BindingOrder <> -1 AndAlso IsNumeric(prop.BindingOrder) Then
                        comboboxControlViewModels.Add(dataCardPropertyViewModel)
                    End If
                End If
            Next
            ' A single combo box has nothing to bind to, so binding needs at least two.
            If comboboxControlViewModels.Count > 1 Then
                ' Controls are ordered ascending by BindingOrder. For orders 2 and 1, the order-1
                ' combo box comes first in the array.
                ListBindingService.BindControls(comboboxControlViewModels.OrderBy(Function(x) x.DataCardProperty.BindingOrder).Select(Function(x) CType(x.Control, PropertyCombobox)).ToArray(), True, DataCardColumn.ListBindings)
            End If
        End Sub
        Private Property _selectedEntityProperties As IEnumerable(Of PropInst)
    End Class
End Namespace
