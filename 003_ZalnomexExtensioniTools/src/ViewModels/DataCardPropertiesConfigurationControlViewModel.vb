' Backs a view that edits an ordered list of data card property configurations. DataCardProperties
' holds the configured entries. SelectedDataCardProperty drives DataCardPropertyControls, which is
' refilled with that entry's configuration controls whenever the selection changes. Commands add
' entries from a dialog, remove the entries selected in the view, and move the current selection
' up or down. Adding by category asks the Vault category service which user-defined properties the
' category uses, and appends one configuration for each active one.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Autodesk.Connectivity.WebServices
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Extension.iTools.Models
Imports Zalnomex.Extension.iTools.Services
Imports Zalnomex.Extension.iTools.Utils
Imports Zalnomex.Extension.iTools.Views.Windows

Namespace ViewModels

    Public Class DataCardPropertiesConfigurationControlViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Sub New()
            MyBase.New
        End Sub

        Public Property DataCardPropertyControls As New ObservableCollection(Of Object)
        ''' <summary>
        ''' Holds the multi-selection that removal works on. It starts empty, so removal before any
        ''' selection only resets the current item.
        ''' </summary>
        Public Property SelectedDataCardProperties As IEnumerable(Of DataCardPropertyBase) = Enumerable.Empty(Of DataCardPropertyBase)
        Public Property DataCardProperties As New ObservableCollection(Of Object)

        Private Property _selectedDataCardProperty As DataCardPropertyBase
        ''' <summary>
        ''' Setting this is the only step that refreshes DataCardPropertyControls. Code that changes
        ''' the selection must go through this setter so the control panel stays in sync.
        ''' </summary>
        Public Property SelectedDataCardProperty As DataCardPropertyBase
            Get
                Return _selectedDataCardProperty
            End Get
            Set
                _selectedDataCardProperty = Value

                'configuration controls
                DataCardPropertyControls.Clear()
                ' The list is cleared and rebuilt rather than diffed, so bound controls are
                ' recreated on each selection change.
                For Each configurationControl In _selectedDataCardProperty.ToCommoniToolsConfigurationControls
                    DataCardPropertyControls.Add(configurationControl)
                Next
            End Set
        End Property

        Private _addDataCardPropertyCommand As RelayCommand
        Public ReadOnly Property AddDataCardPropertyCommand As RelayCommand
            Get
                ' The command is created on first access through AssignCommand with the empty
                ' backing field. Later reads return the cached instance because If returns the
                ' field once it is non-null.
                Return If(_addDataCardPropertyCommand, ProcessService.AssignCommand(_addDataCardPropertyCommand, New RelayCommand(AddressOf AddDataCardProperty)))
            End Get
        End Property

        Private Sub AddDataCardProperty()
            Dim wnd As New DataCardPropertyAddWindow
            wnd.ShowDialog

            ' Any result other than Ok, such as closing the window, leaves the list untouched.
            If wnd.ViewModel.DialogResult <> DialogResult.Ok Then
                Return
            End If

            ' A chosen property definition takes precedence over the category combobox. That
            ' single entry is appended and then selected through the setter, so its controls
            ' appear at once.
            If wnd.PropertyDefintionCombobox.ViewModel.SelectedPropertyDefinition IsNot Nothing Then
                DataCardProperties.Add(wnd.PropertyDefintionCombobox.ViewModel.SelectedPropertyDefinition.ToDataCardPropertyConfiguration)

                'select new created configuration
                SelectedDataCardProperty = DataCardProperties.Last

            Else
                ' With no property picked, the whole category is expanded instead, and the current
                ' selection is left as it was.
                Dim category As Cat = wnd.CategoryCombobox.ViewModel.SelectedCategory.AcwCategory
                AddCategoryPropertiesToDataCardColumn(category, DataCardProperties)
            End If
        End Sub

        Public Shared Sub AddCategoryPropertiesToDataCardColumn(category As Cat, ByRef propertyList As ObservableCollection(Of Object))
            ' Only behaviors named "UserDefinedProperty" are requested, so the returned arrays
            ' list the properties assigned to the category.
            Dim categoryConfig As CatCfg = VaultService.Instance.Connection.WebServiceManager.CategoryService.GetCategoryConfigurationById(category.Id, "UserDefinedProperty".ToSingleArray)

            If categoryConfig IsNot Nothing AndAlso categoryConfig.BhvCfgArray IsNot Nothing Then
                For Each behaviorConfig As BhvCfg In categoryConfig.BhvCfgArray
                    If behaviorConfig.BhvArray IsNot Nothing Then
                        ' Sorting happens per behavior configuration. For two configurations
                        ' holding "Title, Author" and "Date", the result is Author, Title, Date.
                        ' Entries already present are not checked, so repeats are appended again.
                        For Each behave As Bhv In behaviorConfig.BhvArray.OrderBy(Function(x) x.DisplayName)
                            ' Each display name is resolved to a property definition. Only
                            ' definitions whose IsAct is set are added, in place, to the caller's
                            ' list.
                            If behave.DisplayName.ToPropertyDefinition.IsAct Then
                                propertyList.Add(behave.DisplayName.ToPropertyDefinition.ToDataCardPropertyConfiguration)
                            End If
                        Next
                    End If
                Next
            End If
        End Sub

        Private _removeDataCardPropertyCommand As RelayCommand
        Public ReadOnly Property RemoveDataCardPropertyCommand As RelayCommand
            Get
                Return If(_removeDataCardPropertyCommand, ProcessService.AssignCommand(_removeDataCardPropertyCommand, New RelayCommand(AddressOf RemoveDataCardProperty)))
            End Get
        End Property

        Private Sub RemoveDataCardProperty()
            ' The selection is copied with ToList before removing, so removal does not enumerate
            ' the selection while the list it came from changes. Afterwards the first remaining
            ' entry becomes current, or Nothing when the list is empty.
            SelectedDataCardProperties.ToList.ForEach(Sub(x) DataCardProperties.Remove(x))

            'select first item in datacard list
            SelectedDataCardProperty = DataCardProperties.FirstOrDefault
        End Sub


        Private _moveDataCardPropertyUpCommand As RelayCommand
        Public ReadOnly Property MoveDataCardPropertyUpCommand As RelayCommand
            Get
                Return If(_moveDataCardPropertyUpCommand, ProcessService.AssignCommand(_moveDataCardPropertyUpCommand, New RelayCommand(AddressOf MoveDataCardPropertyUp)))
            End Get
        End Property

        ''' <summary>
        ''' Reordering acts only on the single current item, not the multi-selection.
        ''' </summary>
        Private Sub MoveDataCardPropertyUp()
            CollectionService.MoveUp(SelectedDataCardProperty, DataCardProperties)
        End Sub

        Private _moveDataCardPropertyDownCommand As RelayCommand
        Public ReadOnly Property MoveDataCardPropertyDownCommand As RelayCommand
            Get
                Return If(_moveDataCardPropertyDownCommand, ProcessService.AssignCommand(_moveDataCardPropertyDownCommand, New RelayCommand(AddressOf MoveDataCardPropertyDown)))
            End Get
        End Property

        Private Sub MoveDataCardPropertyDown()
            CollectionService.MoveDown(SelectedDataCardProperty, DataCardProperties)
        End Sub

    End Class

End Namespace
