Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Threading
Imports System.Windows
Imports System.Windows.Input
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Extension.iTools.Models

Namespace ViewModels
    ''' <summary>
    ''' The data card of one entity: the card's tabs with their fields, filled with the entity's
    ''' vault property values. While Locked the fields are read-only; "Edit properties" unlocks
    ''' them and "Save properties" writes the edited values to the vault.
    ''' </summary>
    Public Class DataCardTabVaultBaseControlViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Protected Sub OnPropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

#Region "Properties"
        Public ReadOnly Property VaultService As VaultService
            Get
                Return VaultService.Instance
            End Get
        End Property

        Private _configuration As Models.DataCard
        ''' <summary>
        ''' The card's layout. Setting it (re)builds the tabs once an entity is set.
        ''' </summary>
        Public Property Configuration As Models.DataCard
            Get
                Return _configuration
            End Get
            Set(value As Models.DataCard)
                If Object.Equals(_configuration, value) Then Return
                _configuration = value
                LoadTabs()
                OnPropertyChanged(NameOf(Configuration))
            End Set
        End Property

        Private _selectedEntity As IEntity
        ''' <summary>
        ''' The entity the card shows. Setting it (re)builds the tabs once a layout is set.
        ''' </summary>
        Public Property SelectedEntity As IEntity
            Get
                Return _selectedEntity
            End Get
            Set(value As IEntity)
                If Object.Equals(_selectedEntity, value) Then Return
                _selectedEntity = value
                LoadTabs()
                OnPropertyChanged(NameOf(SelectedEntity))
            End Set
        End Property

        ''' <summary>
        ''' The explorer selection the card was opened for.
        ''' </summary>
        Public Property SelectionChangedEventArgs As Autodesk.Connectivity.Explorer.Extensibility.SelectionChangedEventArgs

        Private _locked As Boolean
        Public Property Locked As Boolean
            Get
                Return _locked
            End Get
            Set(value As Boolean)
                If _locked = value Then Return
                _locked = value
                ApplyLocked()
                OnPropertyChanged(NameOf(Locked))
            End Set
        End Property

        Public Property EditPropertiesButtonVisible As Boolean

        Public Property SavePropertiesButtonVisible As Boolean

        ''' <summary>
        ''' A short message after a save; it clears itself.
        ''' </summary>
        Public Property Status As String

        Public Property Tabs As New ObservableCollection(Of DataCardTabViewModel)

        ''' <summary>
        ''' Every property control of every tab.
        ''' </summary>
        Public ReadOnly Property AllDataCardControls As IEnumerable(Of Object)
            Get
                Return AllFields.Where(Function(x) x.Control IsNot Nothing).Select(Function(x) x.Control).ToArray()
            End Get
        End Property

        ''' <summary>
        ''' The property controls of the vault fields not configured as read-only: the values a
        ''' save writes.
        ''' </summary>
        Public ReadOnly Property AllWritebleDataCardControls As IEnumerable(Of Object)
            Get
                Return AllFields.Where(Function(x) x.Control IsNot Nothing AndAlso
                                           TypeOf x.DataCardProperty Is DataCardPropertyVaultBase AndAlso
                                           Not CType(x.DataCardProperty, DataCardPropertyVaultBase).ReadOnly).Select(Function(x) x.Control).ToArray()
            End Get
        End Property

        Private ReadOnly Property AllFields As IEnumerable(Of DataCardPropertyViewModel)
            Get
                Return Tabs.SelectMany(Function(tab) tab.Items).SelectMany(Function(column) column.Items)
            End Get
        End Property
#End Region

#Region "Constructor"
        Public Sub New()
        End Sub
#End Region

#Region "Methods"
        ''' <summary>
        ''' One tab per configured tab and one column per configured column, each kept only when
        ''' the entity passes its condition lists.
        ''' </summary>
        Private Sub LoadTabs()
            Tabs.Clear()
            If Configuration Is Nothing OrElse SelectedEntity Is Nothing Then Return

            For Each cardTab In Configuration.Tabs.OfType(Of DataCardTabBase)
                If Not VaultService.ValidateConditions(SelectedEntity, cardTab.ConditionLists) Then Continue For
                Dim tabViewModel As New DataCardTabViewModel(cardTab)
                For Each column In cardTab.DataCardColumns.OfType(Of DataCardColumnBase)
                    If Not VaultService.ValidateConditions(SelectedEntity, column.ConditionLists) Then Continue For
                    tabViewModel.Items.Add(New DataCardPropertiesViewModel(SelectedEntity, column))
                Next
                Tabs.Add(tabViewModel)
            Next
            ApplyLocked()
        End Sub

        ''' <summary>
        ''' Only writable fields of an unlocked card accept input.
        ''' </summary>
        Private Sub ApplyLocked()
            Dim writable = AllWritebleDataCardControls
            For Each control In AllDataCardControls.OfType(Of UIElement)
                control.IsEnabled = Not Locked AndAlso writable.Contains(control)
            Next
        End Sub

        ''' <summary>
        ''' Writes the values of the writable fields to the vault (matched to the definitions by
        ''' display name) and shows the card again with the saved values.
        ''' </summary>
        Public Sub SaveProperties()
            Mouse.OverrideCursor = Cursors.Wait
            Try
                Dim entity = SelectedEntity
                entity = VaultService.CommitValues(AllWritebleDataCardControls.ToList(), VaultService, entity, False)
                If EditPropertiesButtonVisible Then
                    Locked = True
                    SavePropertiesButtonVisible = False
                End If
                SelectedEntity = entity
                ShowSavedInfo()
            Finally
                Mouse.OverrideCursor = Nothing
            End Try
        End Sub

        Public Sub ShowSavedInfo()
            Dim worker As New BackgroundWorker
            AddHandler worker.DoWork, Sub()
                                          Status = "Properties saved.."
                                          Thread.Sleep(1200)
                                          Status = String.Empty
                                      End Sub
            worker.RunWorkerAsync()
        End Sub
#End Region

#Region "Commands"
        Private _editPropertiesCommand As RelayCommand
        Public ReadOnly Property EditPropertiesCommand As RelayCommand
            Get
                Return If(_editPropertiesCommand, ProcessService.AssignCommand(_editPropertiesCommand, New RelayCommand(AddressOf EditProperties)))
            End Get
        End Property

        Private Sub EditProperties(x As Object)
            Locked = False
            SavePropertiesButtonVisible = True
        End Sub

        Private _savePropertiesCommand As RelayCommand
        Public ReadOnly Property SavePropertiesCommand As RelayCommand
            Get
                Return If(_savePropertiesCommand, ProcessService.AssignCommand(_savePropertiesCommand, New RelayCommand(Sub(x) SaveProperties())))
            End Get
        End Property
#End Region

    End Class
End Namespace
