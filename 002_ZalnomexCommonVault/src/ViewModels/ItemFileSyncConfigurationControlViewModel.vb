' Backs the item/file synchronization configuration control. It offers the vault's property
' definitions, sorted by display name, and the values of the synchronization direction enumeration
' as lists that are built once and then reused for pickers. It also holds the configuration being
' edited. Assigning a configuration does three things: it gives the configuration's condition
' lists to the nested condition list control, it sets the from/to visibility flag, and it rebinds
' each entry's two property definitions to objects in the sorted list. The commands append a new
' entry or drop the last one. The control passed to the constructor must exist before
' Configuration is set, because the setter reaches into it.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports Autodesk.Connectivity.WebServices
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Enums

Namespace ViewModels
Public Class ItemFileSyncConfigurationControlViewModel
    Implements System.ComponentModel.INotifyPropertyChanged

#Region "Properties"

    Public Property MainControl As Zalnomex.Common.Vault.Views.Controls.ItemFileSyncConfigurationControl
    Public Property FromToVisible As Boolean

    ''' <summary>
    ''' PropertyDefinitions.
    ''' </summary>
    Private WithEvents _propertyDefinitions As ObservableCollection(Of PropDef)
    ''' <summary>
    ''' The list is filled from VaultService on the first read and the same collection is returned
    ''' afterwards, so definitions added to the vault later do not appear.
    ''' </summary>
    Public ReadOnly Property PropertyDefinitions As ObservableCollection(Of PropDef)
        Get
            If _propertyDefinitions Is Nothing Then
                _propertyDefinitions = New ObservableCollection(Of PropDef)()

                For Each Item In VaultService.Instance.AllPropertyDefinitions.OrderBy(Function(x) x.DispName)
                    _propertyDefinitions.Add(Item)
                Next
            End If

            Return _propertyDefinitions
        End Get
    End Property

    ''' <summary>
    ''' Property conditions.
    ''' </summary>
    Private WithEvents _directionConditions As ObservableCollection(Of ItemFileSynchronizationDirection)
    Public Property DirectionConditions As ObservableCollection(Of ItemFileSynchronizationDirection)
        Get
            If _directionConditions Is Nothing Then
                _directionConditions = New ObservableCollection(Of ItemFileSynchronizationDirection)()

                Dim allValues As Array = System.Enum.GetValues(GetType(ItemFileSynchronizationDirection))
                For Each Item As Object In allValues
                    ' Each boxed enumeration value is turned into its integer and converted back
                    ' to the enumeration type when added, so the list holds every declared
                    ' direction in declaration order.
                    _directionConditions.Add(CInt(Item))
                Next
            End If

            Return _directionConditions
        End Get
        Set(value As ObservableCollection(Of ItemFileSynchronizationDirection))
            ' The comparison goes through the getter, so the first assignment may build the
            ' default list before replacing it, and no change notification is raised.
            If Equals(DirectionConditions, value) Then Return
            _directionConditions = value
        End Set
    End Property

    ''' <summary>
    ''' Configuration.
    ''' </summary>
    Private WithEvents _configuration As ItemFileSyncronizationConfiguration
    Public Property Configuration As ItemFileSyncronizationConfiguration
        Get
            Return _configuration
        End Get
        Set(value As ItemFileSyncronizationConfiguration)
            ' Setting Nothing clears the field but leaves the nested control's condition lists and
            ' FromToVisible as they were.
            If Equals(Configuration, value) Then Return
            _configuration = value

            If _configuration IsNot Nothing Then
                MainControl.ConditionListConfigurationControl.ViewModel.ConditionLists = _configuration.ConditionLists
                MainControl.ConditionListConfigurationControl.ViewModel.AddConditionListEnabled = True
                ' This is True only when the entry list exists and has at least one entry.
                FromToVisible = (_configuration.ItemFileSyncronizations IsNot Nothing AndAlso _
                    _configuration.ItemFileSyncronizations.Any)

                If _configuration.ItemFileSyncronizations IsNot Nothing Then
                    For Each itemFileSyncronization In _configuration.ItemFileSyncronizations
                        ' Stored definitions are separate objects from those in
                        ' PropertyDefinitions, so each one is swapped for the list's object with
                        ' the same display name, and a selector bound to that list then shows it
                        ' as selected. An entry whose definition is named "Title" gets the list's
                        ' "Title" object. An entry with no definition, or with a name missing from
                        ' the list, gets Nothing.
                        itemFileSyncronization.PropertyDefinition1 = PropertyDefinitions.FirstOrDefault(Function(x) x.DispName = itemFileSyncronization.PropertyDefinition1?.DispName)
                        itemFileSyncronization.PropertyDefinition2 = PropertyDefinitions.FirstOrDefault(Function(x) x.DispName = itemFileSyncronization.PropertyDefinition2?.DispName)
                    Next
                End If
            End If


            ' The command properties are announced together with Configuration so that bindings
            ' re-read them after the configuration changes.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("AddSyncPropertyCommand"))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("RemoveSyncPropertyCommand"))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Configuration"))
        End Set
    End Property

#End Region

    Public Sub New(ByVal mainControl As Views.Controls.ItemFileSyncConfigurationControl)
        Me.MainControl = mainControl
    End Sub

#Region "Commands"

    ''' <summary>
    ''' Add file synchronization property.
    ''' </summary>
    ''' <remarks></remarks>
    Private _addSyncPropertyCommand As RelayCommand
    Public ReadOnly Property AddSyncPropertyCommand As RelayCommand
        Get
            ' The If operator returns the cached command once the field is set; otherwise
            ' ProcessService.AssignCommand receives the field and a new command bound to
            ' AddConfiguration.
            Return If(_addSyncPropertyCommand, ProcessService.AssignCommand(_addSyncPropertyCommand, New RelayCommand(AddressOf AddConfiguration)))
        End Get
    End Property
    Private Sub AddConfiguration()
        ' When there is no configuration or no entry list, the command does nothing and
        ' FromToVisible stays unchanged.
        If Configuration Is Nothing OrElse Configuration.ItemFileSyncronizations Is Nothing Then Return
        Configuration.ItemFileSyncronizations.Add(New Models.ItemFileSyncronization())
        FromToVisible = True
    End Sub

    ''' <summary>
    ''' Remove file synchronization property.
    ''' </summary>
    ''' <remarks></remarks>
    Private _removeSyncPropertyCommand As RelayCommand
    Public ReadOnly Property RemoveSyncPropertyCommand As RelayCommand
        Get
            Return If(_removeSyncPropertyCommand, ProcessService.AssignCommand(_removeSyncPropertyCommand, New RelayCommand(AddressOf RemoveSyncProperty)))
        End Get
    End Property
    Private Sub RemoveSyncProperty()
        ' Only the last entry is removed, whatever the user has selected, and an empty list leaves
        ' everything unchanged.
        If Configuration.ItemFileSyncronizations.Any() Then
            Configuration.ItemFileSyncronizations.Remove(Configuration.ItemFileSyncronizations.Last())
            FromToVisible = Configuration.ItemFileSyncronizations.Any
        End If
    End Sub

#End Region

#Region ""

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
#End Region
End Class
End Namespace
