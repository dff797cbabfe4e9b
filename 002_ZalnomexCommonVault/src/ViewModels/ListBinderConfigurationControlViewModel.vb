' Backs the list-binding editor control: the user picks a source and a target entity class and
' property definition, then decides for each value in the source list which target list values are
' bound to it and which one is the default. Events from the control's combobox view models and
' list view drive the flow: choosing an entity class loads its property definitions, choosing a
' source definition fills SourcePropertyValues, and selecting a source value rebuilds
' TargetPropertyValues with flags read from ListBindings. Ticking IsBound or IsDefault on a target
' row is written at once into the in-memory ListBindings. Those changes reach storage through
' ListBindingService only on Save, SaveAndClose or ClearBindings. Bindings can also be imported
' from a legacy XML config file that sits next to the assembly.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports Autodesk.Connectivity.WebServices
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.ViewModels
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Views
Imports Zalnomex.Common.Vault.Views.Controls
Imports Zalnomex.Common.Views
Imports Zalnomex.Common.Utils

Namespace ViewModels
    Public Class ListBinderConfigurationControlViewModel
        Implements INotifyPropertyChanged


        ''' <summary>
        ''' Cache for MainWindow. It stays Nothing until the control is found hosted in a window.
        ''' </summary>
        Private Property _mainWindow As Window

        Public ReadOnly Property MainWindow As Window
            Get
                ' Window.GetWindow returns Nothing while the control is not yet inside a window,
                ' so the lookup is retried on each read until it succeeds. Close in SaveAndClose
                ' and Cancel relies on it having a window by then.
                If _mainWindow Is Nothing Then _mainWindow = Window.GetWindow(Me.MainControl)
                Return _mainWindow
            End Get
        End Property

        Public Property ImportLegacyiToolsBindingsButtonVisible() As Boolean

        Public Property CancelButtonVisible() As Boolean

        Public Property SaveAndCloseButtonVisible() As Boolean

        Public Property SaveButtonVisible() As Boolean

        ''' <summary>
        ''' One row per list value of the selected source property definition, all created unbound
        ''' and not default by AddSourcePropertyValue.
        ''' </summary>
        Public Property SourcePropertyValues As New ObservableCollection(Of ListBindingPropertyValue)()
        ''' <summary>
        ''' Selecting a source value in the list view sets this. It is the key under which target
        ''' ticks are stored in ListBindings. While it is Nothing, ticks are rejected.
        ''' </summary>
        Public Property SelectedSourcePropertyValue() As ListBindingPropertyValue

        ''' <summary>
        ''' Rows for the target definition's list values. Each row's flags mirror the stored binding
        ''' for the currently selected source value, and each row has a TargetPropertyValueChanged
        ''' handler attached.
        ''' </summary>
        Public Property TargetPropertyValues As New ObservableCollection(Of ListBindingPropertyValue)()
        Public Property MainControl() As ListBinderConfigurationControl


        Public Property Status() As String

        ''' <summary>
        ''' Backing store for ListBindings. It is loaded lazily and then edited in place by the tick
        ''' handlers.
        ''' </summary>
        Private Property _listBinding() As ObservableCollection(Of ListBindingItem)

        Public Property ListBindings() As ObservableCollection(Of ListBindingItem)
            Get
                ' The first read loads the persisted bindings through ListBindingService. Later
                ' reads return the same collection, including unsaved edits.
                If _listBinding Is Nothing Then _listBinding = ListBindingService.LoadSavedListBindings()

                Return _listBinding
            End Get
            Set(value As ObservableCollection(Of ListBindingItem))
                ' Going through the getter means that assigning before the first read still
                ' triggers a load before the new value replaces it.
                If Object.Equals(Me.ListBindings, value) Then Return
                _listBinding = value
            End Set
        End Property

        Public ReadOnly Property LegacyiToolsListBindingSettingsFullFileName() As String
            Get
                Dim iToolsPluginConfig =
                        "iTools.Vault.Explorer.PlugIn.PropertyEdit.PlugIn.Nomenclature.dll.Config"
                ' The legacy config is looked up under a fixed file name in the same directory as
                ' the executing assembly, not in a user or data folder.
                Dim nextFilename =
                        IO.Path.Combine(IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location),
                                        iToolsPluginConfig)

                Return nextFilename
            End Get
        End Property

        Public ReadOnly Property LegacyiToolsListBindingSettingsExist() As Boolean
            Get
                ' The file is checked on each read. The constructor reads this only once to decide
                ' whether the import button is shown.
                Return IO.File.Exists(LegacyiToolsListBindingSettingsFullFileName)
            End Get
        End Property

        Private _legacyiToolsListBindingSettings As ListBingLegacy.Settings

        Public Property LegacyiToolsListBindingSettings() As ListBingLegacy.Settings
            Get
                ' The settings are read lazily and then cached. If the file is absent, an empty
                ' Settings object is kept so that callers can still reach Lists.
                If _legacyiToolsListBindingSettings Is Nothing Then
                    _legacyiToolsListBindingSettings = New ListBingLegacy.Settings()

                    If LegacyiToolsListBindingSettingsExist Then
                        ' The freshly created empty instance serves only as the receiver of the
                        ' DeserializeFromXML extension call. Its result replaces it.
                        _legacyiToolsListBindingSettings =
                                _legacyiToolsListBindingSettings.DeserializeFromXML(Of ListBingLegacy.Settings)(
                                    LegacyiToolsListBindingSettingsFullFileName)
                    End If
                End If

                Return _legacyiToolsListBindingSettings
            End Get
            Set(value As ListBingLegacy.Settings)
                If Object.Equals(_legacyiToolsListBindingSettings, value) Then Return
                _legacyiToolsListBindingSettings = value
            End Set
        End Property

        Private ReadOnly Property LegacyiToolsBindingsList() As ListBingLegacy.List
            Get
                ' The legacy list is picked by a Name equal to the DispName of the currently
                ' selected source property definition. The comparison is String.Equals, so it is
                ' case sensitive.
                Dim bindingList = Me.LegacyiToolsListBindingSettings.Lists.FirstOrDefault(
                    Function(x) x.Name.Equals(MainControl.SourcePropertyDefintionCombobox.ViewModel.SelectedPropertyDefinition.DispName))
                If bindingList IsNot Nothing Then Return bindingList

                ' Return new one to avoid ugly null reference code
                Return New ListBingLegacy.List()
            End Get
        End Property

        Public Sub New(mainControl As ListBinderConfigurationControl)
            Me.MainControl = mainControl
            ' This is evaluated once at construction. A legacy file created later does not show
            ' the button until a new view model is built.
            ImportLegacyiToolsBindingsButtonVisible = LegacyiToolsListBindingSettingsExist

            ' Entity class changes on either side reload that side's property definitions.
            ' Property definition changes refill the value lists.
            AddHandler mainControl.SourceEntityClassCombobox.ViewModel.PropertyChanged, AddressOf SourceEntityClassIdChanged
            AddHandler mainControl.TargetEntityClassCombobox.ViewModel.PropertyChanged, AddressOf TargetEntityClassIdChanged

            AddHandler mainControl.SourcePropertyDefintionCombobox.ViewModel.PropertyChanged, AddressOf SourcePropertyDefinionChanged
            AddHandler mainControl.TargetPropertyDefintionCombobox.ViewModel.PropertyChanged, AddressOf TargetPropertyDefinionChanged

            ' Selecting a different source value rebuilds the target rows so that their flags
            ' reflect that value's stored binding.
            AddHandler mainControl.SourcePropertyValuesListView.SelectionChanged, AddressOf SourcePropertyDefintionSelectionChanged

            ' Non-admins still get a fully wired view model. Only the control is disabled after
            ' the message, so nothing can be edited through it.
            If Not VaultService.Instance.IsAdmin() Then
                MessageBox.Show("You need to have administrator privileges to edit list bindings..",
                                "Need to be administrator", MessageBoxButton.OK, MessageBoxImage.Error)
                mainControl.IsEnabled = False
            End If
        End Sub

        Public Sub SourceEntityClassIdChanged(sourceEntityClassIdComboboxViewModel As EntityClassComboboxViewModel, e As PropertyChangedEventArgs)
            ' Only the SelectedEntityClass change is handled. Other property notifications from
            ' the combobox view model pass through the Select without effect.
            If sourceEntityClassIdComboboxViewModel Is Nothing Then Return

            Select Case e.PropertyName
                Case "SelectedEntityClass"
                    ' The old definitions are cleared first so that LoadDefinitions does not mix
                    ' the previous class's definitions with the new ones.
                    MainControl.SourcePropertyDefintionCombobox.ViewModel.PropertyDefinitions.Clear()
                    MainControl.SourcePropertyDefintionCombobox.ViewModel.LoadDefinitions(
                        sourceEntityClassIdComboboxViewModel.SelectedEntityClass.ClassId)
            End Select
        End Sub

        Public Sub SourcePropertyDefintionSelectionChanged()
            ' The target definition is taken from the target combobox. The rows are rebuilt for
            ' the newly selected source value.
            ReloadTargetValues(MainControl.TargetPropertyDefintionCombobox.ViewModel)
        End Sub


        Public Sub SourcePropertyDefinionChanged(sourcePropertyDefinitionComboboxViewModel As PropertyDefinitionComboboxViewModel, e As PropertyChangedEventArgs)
            ' When the source selection becomes Nothing, for example during ClearBindings, nothing
            ' is reset here.
            If sourcePropertyDefinitionComboboxViewModel Is Nothing OrElse
                   sourcePropertyDefinitionComboboxViewModel.SelectedPropertyDefinition Is Nothing Then Return

            ' These resets run for any property change from the source combobox, not only
            ' SelectedPropertyDefinition. Target rows built for an old source value would
            ' otherwise keep stale flags.
            MainControl.TargetPropertyDefintionCombobox.ViewModel.SelectedPropertyDefinition = Nothing
            TargetPropertyValues.Clear()

            Select Case e.PropertyName
                Case "SelectedPropertyDefinition"
                    SourcePropertyValues.Clear()

                    ' Each list value of the new source definition becomes a fresh row. Nothing
                    ' from ListBindings is applied to the source side.
                    For Each propertyListValue In sourcePropertyDefinitionComboboxViewModel.SelectedPropertyDefinitionListValues
                        AddSourcePropertyValue(sourcePropertyDefinitionComboboxViewModel.SelectedPropertyDefinition.Id,
                                               propertyListValue)
                    Next
            End Select


        End Sub

        Public Sub AddSourcePropertyValue(ByVal propertyDeifnitionId As Long, ByVal propertyValue As Object)
            ' Source rows always start with IsBound and IsDefault False. GetListBinding copies
            ' these flags when it creates a new ListBindingItem.
            Dim listBindingPropertyValue = New ListBindingPropertyValue(propertyValue, False, False, propertyDeifnitionId)
            SourcePropertyValues.Add(listBindingPropertyValue)
        End Sub

        Public Sub TargetEntityClassIdChanged(targetEntityClassIdComboboxViewModel As EntityClassComboboxViewModel, e As PropertyChangedEventArgs)
            ' This mirrors SourceEntityClassIdChanged for the target combobox.
            If targetEntityClassIdComboboxViewModel Is Nothing Then Return

            Select Case e.PropertyName
                Case "SelectedEntityClass"
                    MainControl.TargetPropertyDefintionCombobox.ViewModel.PropertyDefinitions.Clear()
                    MainControl.TargetPropertyDefintionCombobox.ViewModel.LoadDefinitions(
                        targetEntityClassIdComboboxViewModel.SelectedEntityClass.ClassId)
            End Select
        End Sub

        Public Sub TargetPropertyDefinionChanged(targetPropertyDefinitionComboboxViewModel As PropertyDefinitionComboboxViewModel, e As PropertyChangedEventArgs)
            If targetPropertyDefinitionComboboxViewModel Is Nothing OrElse
                   targetPropertyDefinitionComboboxViewModel.SelectedPropertyDefinition Is Nothing Then Return

            ' A definition cannot be bound to itself. For example, source and target both with Id
            ' 12 are rejected, and the target side is cleared again.
            If MainControl.SourcePropertyDefintionCombobox.ViewModel.SelectedPropertyDefinition IsNot Nothing AndAlso
                   targetPropertyDefinitionComboboxViewModel.SelectedPropertyDefinition.Id =
                       MainControl.SourcePropertyDefintionCombobox.ViewModel.SelectedPropertyDefinition.Id Then
                MessageBox.Show("Cannot bind between values in same list")
                MainControl.TargetPropertyDefintionCombobox.ViewModel.SelectedPropertyDefinition = Nothing
                TargetPropertyValues.Clear()
                Return
            End If

            ' The value rows are only rebuilt for a SelectedPropertyDefinition change, after the
            ' self-binding check has passed.
            Select Case e.PropertyName
                Case "SelectedPropertyDefinition"
                    ReloadTargetValues(targetPropertyDefinitionComboboxViewModel)
            End Select
        End Sub

        ''' <summary>
        ''' Called with the target row, not the source row. It clears that row's flags so a tick
        ''' made with no source value selected is undone. The resets raise PropertyChanged again,
        ''' which TargetPropertyValueChanged ignores.
        ''' </summary>
        Private Function SourcePropertyValueSelected(sourceListBindingPropertyValue As ListBindingPropertyValue) As Boolean
            ' Without a selected source value, a tick has no ListBindingItem to go into, so it is
            ' rolled back instead of being stored.
            If SelectedSourcePropertyValue Is Nothing Then
                MessageBox.Show("Please select source property first")

                ' Make target property value false again
                _resettingTargetFlags = True
                sourceListBindingPropertyValue.IsBound = False
                sourceListBindingPropertyValue.IsDefault = False
                _resettingTargetFlags = False

                Return False
            End If

            Return True
        End Function


        Public Sub ReloadTargetValues(targetPropertyDefinitionComboboxViewModel As PropertyDefinitionComboboxViewModel)
            ' The old rows are dropped from the collection, and new rows are created with flags
            ' computed by GetTargetListBindingPropertyValue for the current source selection.
            TargetPropertyValues.Clear()
            For Each propertyListValue In targetPropertyDefinitionComboboxViewModel.SelectedPropertyDefinitionListValues
                AddTargetListBindingPropertyValue(targetPropertyDefinitionComboboxViewModel.SelectedPropertyDefinition.Id,
                                            propertyListValue)
            Next
        End Sub


        Private Sub AddTargetListBindingPropertyValue(ByVal targetPropertyDefinitionId As Long, ByVal propertyValue As Object)
            ' The row gets its flags from ListBindings before the handler is attached, so these
            ' initial values are not echoed back as new bindings.
            Dim listBindingPropertyValue = GetTargetListBindingPropertyValue(targetPropertyDefinitionId, propertyValue)

            AddHandler listBindingPropertyValue.PropertyChanged, AddressOf TargetPropertyValueChanged
            TargetPropertyValues.Add(listBindingPropertyValue)
        End Sub

        ''' <summary>
        ''' This is True only while code flips a target row's flags back. TargetPropertyValueChanged
        ''' checks it so that the reset is not written into ListBindings or validated again.
        ''' </summary>
        Private _resettingTargetFlags As Boolean

        ''' <summary>
        ''' Every change to IsBound or IsDefault on a target row, other than a reset made while
        ''' checking it, goes straight into ListBindings for the currently selected source value.
        ''' Nothing is held back until Save.
        ''' </summary>
        Private Sub TargetPropertyValueChanged(targetListBindingPropertyValue As ListBindingPropertyValue, e2 As PropertyChangedEventArgs)
            ' Programmatic rollbacks are ignored here so that they do not recurse into the
            ' add/remove or default logic.
            If _resettingTargetFlags Then Return
            Select Case e2.PropertyName
                Case "IsBound"
                    ' SelectedSourcePropertyValue is read at event time, so the tick always goes
                    ' to whichever source value is currently selected.
                    AddNewPropertyBinding(SelectedSourcePropertyValue, targetListBindingPropertyValue)

                Case "IsDefault"
                    SetTargetPropertyBindingValueToDefault(SelectedSourcePropertyValue, targetListBindingPropertyValue)
            End Select
        End Sub

        Private Sub SetTargetPropertyBindingValueToDefault(sourceListBindingPropertyValue As ListBindingPropertyValue, targetListBindingPropertyValue As ListBindingPropertyValue)
            ' The checks run in order: a source value must be selected, the row must be bound, and
            ' no other row may already be default. Only then is the stored target updated.
            If Not SourcePropertyValueSelected(targetListBindingPropertyValue) Then Return

            ' A default must be one of the bound values. Unbound rows have their IsDefault cleared
            ' straight away.
            If Not targetListBindingPropertyValue.IsBound Then
                MessageBox.Show("You need to select if before you can make it to default value", "First select property",
                                MessageBoxButton.OK, MessageBoxImage.Information)
                targetListBindingPropertyValue.IsDefault = False

                Return
            End If

            ' Rows are compared by PropertyValue, so the row being changed is excluded. For
            ' example, if value A is default and B is ticked as default, A matches and B is reset.
            ' Unticking A itself passes, because no other row is default.
            If TargetPropertyValues.Any(
                Function(x) x.IsDefault AndAlso Not targetListBindingPropertyValue.PropertyValue.Equals(x.PropertyValue)) Then
                MessageBox.Show("You can only select one default value", "Only one default value allowed",
                                MessageBoxButton.OK, MessageBoxImage.Information)
                _resettingTargetFlags = True
                targetListBindingPropertyValue.IsDefault = False
                _resettingTargetFlags = False
                Return
            End If


            ' This creates the ListBindingItem if the source value has none yet. A row that is
            ' bound normally already has one, because the IsBound tick passed through
            ' AddNewPropertyBinding.
            Dim listBinding = GetListBinding(sourceListBindingPropertyValue)


            ' Only the stored target with the same definition Id and value gets the new IsDefault.
            ' The on-screen row and the stored copy are separate objects.
            For Each targetPropertyValue In listBinding.TargetValues
                If targetPropertyValue.PropertyDefinitionId = targetListBindingPropertyValue.PropertyDefinitionId AndAlso
                       targetPropertyValue.PropertyValue.Equals(targetListBindingPropertyValue.PropertyValue) Then
                    targetPropertyValue.IsDefault = targetListBindingPropertyValue.IsDefault
                End If
            Next
        End Sub

        Private Sub AddNewPropertyBinding(sourcePropertyValue As ListBindingPropertyValue, targetBindingPropertyValue As ListBindingPropertyValue)
            ' The target row is passed so that a tick made with no source selected can be undone
            ' on that row.
            If Not SourcePropertyValueSelected(targetBindingPropertyValue) Then Return

            Dim listBinding = GetListBinding(sourcePropertyValue)

            ' Ticking stores a new copy of the row with its current flags. Unticking removes the
            ' first stored target that matches on definition Id and value.
            If targetBindingPropertyValue.IsBound Then
                listBinding.TargetValues.Add(New ListBindingPropertyValue(targetBindingPropertyValue.PropertyValue,
                                                                         targetBindingPropertyValue.IsBound,
                                                                         targetBindingPropertyValue.IsDefault,
                                                                         targetBindingPropertyValue.PropertyDefinitionId))
            Else
                'remove the listBindigTargetPropertyValue
                Dim itemToRemove = listBinding.TargetValues.FirstOrDefault(
                    Function(x) x.PropertyDefinitionId = targetBindingPropertyValue.PropertyDefinitionId AndAlso
                                x.PropertyValue.Equals(targetBindingPropertyValue.PropertyValue))
                If itemToRemove IsNot Nothing Then listBinding.TargetValues.Remove(itemToRemove)

                ' If no more bound target values. Remove item from collection
                If Not listBinding.TargetValues.Any Then ListBindings.Remove(listBinding)
            End If
        End Sub

        Private Function GetListBinding(sourcePropertyValue As ListBindingPropertyValue) As ListBindingItem
            ' A source value is identified by its property definition Id plus its value, compared
            ' with Equals. At most the first match is used.
            Dim listBinding = ListBindings.FirstOrDefault(
                Function(x) x.SourceValue.PropertyDefinitionId = sourcePropertyValue.PropertyDefinitionId AndAlso
                            x.SourceValue.PropertyValue.Equals(sourcePropertyValue.PropertyValue))

            If listBinding Is Nothing Then
                ' The new item takes the source row's flags, which are False for rows made by
                ' AddSourcePropertyValue. It is added to ListBindings immediately, before any
                ' target is stored in it.
                listBinding = New ListBindingItem(sourcePropertyValue.PropertyDefinitionId, sourcePropertyValue.IsBound,
                                                  sourcePropertyValue.IsDefault, sourcePropertyValue.PropertyValue)
                ListBindings.Add(listBinding)
            End If

            Return listBinding
        End Function

        Public Function GetTargetListBindingPropertyValue(ByVal propertyDefinitionId As Long,
                                                              ByVal propertyValue As Object) _
                As ListBindingPropertyValue
            Dim isBound = False
            Dim isDefault = False

            ' The lookup is keyed by the selected source value, not by a parameter. With no source
            ' selected, the lambda is False for every item, and both flags stay False.
            Dim listBinding = ListBindings.FirstOrDefault(
                Function(x) SelectedSourcePropertyValue IsNot Nothing AndAlso
                            x.SourceValue.PropertyDefinitionId = SelectedSourcePropertyValue.PropertyDefinitionId AndAlso
                            x.SourceValue.PropertyValue.Equals(SelectedSourcePropertyValue.PropertyValue))

            If listBinding IsNot Nothing Then
                ' Matches on PropertyDefinitionId and value of stored targets.
                isBound = listBinding.TargetValues.Any(Function(x1) x1.PropertyDefinitionId = propertyDefinitionId AndAlso x1.PropertyValue.Equals(propertyValue))
                ' For example, suppose the selected source has stored targets {(definition 40,
                ' "S235", default)}. Then definition 40 with "S235" gives isBound True and
                ' isDefault True, while "S355" gives both False.
                isDefault = listBinding.TargetValues.Any(Function(x1) x1.IsDefault AndAlso x1.PropertyDefinitionId = propertyDefinitionId AndAlso x1.PropertyValue.Equals(propertyValue))
            End If

            Return New ListBindingPropertyValue(propertyValue, isBound, isDefault, propertyDefinitionId)
        End Function

        Private _bindSelectedTargetPropertyValuesCommand As RelayCommand

        Public ReadOnly Property BindSelectedTargetPropertyValuesCommand As RelayCommand
            Get
                ' The cached command is returned if it is set. Otherwise the result of
                ' ProcessService.AssignCommand with a new RelayCommand is returned.
                Return If(_bindSelectedTargetPropertyValuesCommand, ProcessService.AssignCommand(_bindSelectedTargetPropertyValuesCommand, New RelayCommand(Sub(a) BindSelectedTargetPropertyValues())))
            End Get
        End Property

        Private Sub BindSelectedTargetPropertyValues()
            ' SelectedItems yields Object, so the IsBound assignment is late bound. Each change
            ' fires TargetPropertyValueChanged and is stored for the selected source value one row
            ' at a time.
            For Each targetPropertyValue In MainControl.TargetPropertyValuesListView.SelectedItems
                targetPropertyValue.IsBound = True
            Next
        End Sub

        Private _unBindSelectedTargetPropertyValuesCommand As RelayCommand

        Public ReadOnly Property UnBindSelectedTargetPropertyValuesCommand As RelayCommand
            Get
                Return If(_unBindSelectedTargetPropertyValuesCommand, ProcessService.AssignCommand(_unBindSelectedTargetPropertyValuesCommand, New RelayCommand(Sub(a) UnBindSelectedTargetPropertyValues())))
            End Get
        End Property

        Private Sub UnBindSelectedTargetPropertyValues()
            ' Each row is unbound through the same handler. If the last stored target goes, the
            ' whole ListBindingItem is removed.
            For Each targetPropertyValue In MainControl.TargetPropertyValuesListView.SelectedItems
                targetPropertyValue.IsBound = False
            Next

        End Sub


        Private _saveCommand As RelayCommand

        Public ReadOnly Property SaveCommand As RelayCommand
            Get
                Return If(_saveCommand, ProcessService.AssignCommand(_saveCommand, New RelayCommand(Sub(a) Save())))
            End Get
        End Property

        Private Sub Save()
            ' This writes the whole in-memory collection, including every tick made since loading.
            ListBindingService.SaveListBindings(Me.ListBindings)
            Status = "Saved.."
            MessageBox.Show("Successfully saved bindings..", "Save success", MessageBoxButton.OK, MessageBoxImage.Information)
        End Sub

        Private _saveAndCloseCommand As RelayCommand

        Public ReadOnly Property SaveAndCloseCommand As RelayCommand
            Get
                Return If(_saveAndCloseCommand, ProcessService.AssignCommand(_saveAndCloseCommand, New RelayCommand(Sub(a) SaveAndClose())))
            End Get
        End Property

        Private Sub SaveAndClose()
            ' The collection is saved before the window closes. No Status or message is set on
            ' this path.
            ListBindingService.SaveListBindings(ListBindings)
            MainWindow.Close()
        End Sub


        Private _importLegacyiToolsBindingsCommand As RelayCommand

        Public ReadOnly Property ImportLegacyiToolsBindingsCommand As RelayCommand
            Get
                Return If(_importLegacyiToolsBindingsCommand, ProcessService.AssignCommand(_importLegacyiToolsBindingsCommand, New RelayCommand(Sub(a) ImportLegacyiToolsBindings())))
            End Get
        End Property

        Private Sub ImportLegacyiToolsBindings()
            ' Matching is done only against the current SourcePropertyValues and
            ' TargetPropertyValues, so a source and a target definition must be loaded first for
            ' anything to be imported.
            For Each sourcePropertyValue In SourcePropertyValues
                Dim sourcePropertyValue1 = sourcePropertyValue

                For Each item In LegacyiToolsBindingsList.Items
                    Dim item1 = item
                    ' String.Equals(Object) is True only for a String with the same text, so
                    ' source values that are not strings never match a legacy item.
                    If Not item1.Text.Equals(sourcePropertyValue1.PropertyValue) Then Continue For

                    ' Switching the selected source value makes the IsBound ticks below go into
                    ' that value's ListBindingItem through TargetPropertyValueChanged.
                    SelectedSourcePropertyValue = sourcePropertyValue1
                    ' The first legacy list that has an item whose SKeys contain an ID equal to
                    ' the source text is used.
                    Dim legacyTargetBindigList =
                            LegacyiToolsListBindingSettings.Lists.FirstOrDefault(
                                Function(x) x.Items.Any(Function(y) y.SKeys.Any(Function(z) item1.Text.Equals(z.ID))))

                    For Each tarrgetProperty In TargetPropertyValues
                        Dim tarrgetProperty1 = tarrgetProperty
                        ' A target row is bound when one legacy item has the source value in its
                        ' SKeys and the row's value in its TKeys. For example, SKeys ID "Steel"
                        ' with TKeys ID "S235" binds the "S235" row to source "Steel". The import
                        ' only binds and never unbinds.
                        If legacyTargetBindigList IsNot Nothing AndAlso
                               legacyTargetBindigList.Items.Any(
                                   Function(y) y.SKeys.Any(Function(z) z.ID.Equals(sourcePropertyValue1.PropertyValue)) AndAlso
                                               y.TKeys.Any(Function(z) z.ID.Equals(tarrgetProperty1.PropertyValue))) Then
                            tarrgetProperty1.IsBound = True
                        End If
                    Next
                Next
            Next
        End Sub

        Private _clearBindingsCommand As RelayCommand

        Public ReadOnly Property ClearBindingsCommand As RelayCommand
            Get
                Return If(_clearBindingsCommand, ProcessService.AssignCommand(_clearBindingsCommand, New RelayCommand(Sub(a) ClearBindings())))
            End Get
        End Property

        Private Sub ClearBindings()
            ' An empty collection is persisted first, so the stored bindings are wiped at once
            ' without a separate Save.
            ListBindingService.SaveListBindings(New ObservableCollection(Of ListBindingItem)())

            ' The target is cleared before the source. The source handler returns early once its
            ' selection is Nothing, so the lists are emptied explicitly below.
            MainControl.TargetPropertyDefintionCombobox.ViewModel.SelectedPropertyDefinition = Nothing
            MainControl.SourcePropertyDefintionCombobox.ViewModel.SelectedPropertyDefinition = Nothing
            SourcePropertyValues.Clear()
            TargetPropertyValues.Clear()
            ' If ListBindings was never read, this getter call loads the just-emptied store before
            ' clearing it.
            ListBindings.Clear()


            Status = "All bindings cleared.."

            MessageBox.Show("Successfully cleared all bindings..", "Clear success", MessageBoxButton.OK, MessageBoxImage.Information)

        End Sub

        Private _cancelCommand As RelayCommand

        Public ReadOnly Property CancelCommand As RelayCommand
            Get
                Return If(_cancelCommand, ProcessService.AssignCommand(_cancelCommand, New RelayCommand(Sub(a) Cancel())))
            End Get
        End Property

        ''' <summary>
        ''' The window closes without calling SaveListBindings, so ticks made since the last save
        ''' are not written to storage.
        ''' </summary>
        Private Sub Cancel()
            MainWindow.Close()
        End Sub

        ''' <summary>
        ''' This satisfies the INotifyPropertyChanged contract. The class itself contains no
        ''' RaiseEvent for it.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    End Class
End Namespace
