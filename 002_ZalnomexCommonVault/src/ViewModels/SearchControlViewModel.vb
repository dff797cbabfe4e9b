' View model for a search dialog that finds Vault entities by a free-text basic search, by up to
' four property rows, or by an advanced list of conditions, and shows the results in a hosted
' Windows Forms browser control. Initialize must run first: it builds the configuration path,
' attaches the browser, and loads the configuration, which fills the lookup collections and
' selects the first entity type. Changing the entity type resets the conditions, the property rows
' and the browser content. ActiveSearch is the working advanced search, and the SearchConditions
' collection holds the same condition instances for display. Saved searches are kept in the
' configuration and written to a per-user JSON file whenever one is saved or deleted.
Imports System.IO
Imports System.Windows
Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Models.Controls
Imports Zalnomex.Common.Vault.Models.Controls.ComboBoxItems
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Views.Controls
Imports Zalnomex.Common.Services.ConfigurationService
Imports Zalnomex.Common.Services.ProcessService
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Library
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Results
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Settings
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports PropertyChanged
Imports System.ComponentModel
Imports System.Windows.Forms.Integration

Namespace ViewModels
    ''' <summary>
    ''' The PropertyChanged event is never raised by hand in this class, so the UI learns of changes
    ''' to the auto-properties only through the imported PropertyChanged library.
    ''' </summary>
    Public Class SearchControlViewModel
        Implements INotifyPropertyChanged

#Region "Constructor"

        Public Sub New()
            SelectedEntities = New List(Of IEntity)
            VaultService = VaultService.Instance
            SavedSearches = New ObservableCollection(Of SearchConditionList)
            ValidationConditions = New ObservableCollection(Of SearchConditionValidator)
            LookForEntityTypes = New ObservableCollection(Of EntityType)
            ReplaceSearchConditionButtonEnabled = False
            RemoveSearchConditionButtonEnabled = False
            VaultProperties = New ObservableCollection(Of ComboBoxItems.PropertyDefinition)
            VaultPropertyForSearchControlViewModels = New ObservableCollection(Of VaultPropertyForSearchControlViewModel)
            BrowseButtonEnabled = False
            DeleteSavedSearchButtonEnabled = False
            SearchButtonEnabled = False
            StopSearchButtonEnabled = False
            OkButtonEnabled = False
            CancelButtonEnabled = True
            BasicSearchTextBoxEnabled = True
            OkButtonVisible = True
            CancelButtonVisible = True
            SearchTabControlSelectedIndex = 0
            ' The host starts empty; Initialize puts the browser control into it as its child.
            VaultBrowserWindowsFormsHost = New WindowsFormsHost() With {
                .HorizontalAlignment = HorizontalAlignment.Stretch,
                .VerticalAlignment = VerticalAlignment.Stretch
            }
            SearchConditions = New ObservableCollection(Of SearchCondition)
            ' The backing fields are written directly because the IncludeObsoleteIsChecked setter
            ' would read ActiveSearch, whose lazy getter reads SelectedLookForEntityType.Id while
            ' no entity type is selected yet.
            _selectedSavedSearch = Nothing
            _includeObsoleteIsChecked = True
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Must be called once before the dialog is used, because every search, selection and
        ''' status method reads VaultBrowser and Configuration, which are only set here.
        ''' </summary>
        Public Sub Initialize(searchWindow As Window, vaultBrowser As VaultBrowserControl, config As SearchControlConfiguration)
            If searchWindow IsNot Nothing Then AddHandler searchWindow.Unloaded, Sub() If vaultBrowser IsNot Nothing Then vaultBrowser.SaveViewState()
            MainWindow = searchWindow
            ' Resolves to
            ' LocalApplicationData\<VaultName>\Search\<config.Id>\searchConfiguration.json, so
            ' each configuration Id keeps its own saved searches per user and per vault.
            ConfigurationPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), VaultService.VaultName & "\Search\" & config.Id & "\searchConfiguration.json")

            If vaultBrowser Is Nothing Then vaultBrowser = GetNewVaultBrowser()
            ' The browser must be assigned before LoadSavedConfiguration, because selecting the
            ' first entity type there calls VaultBrowser.NavigationModel.RemoveContent.
            Me.VaultBrowser = vaultBrowser
            VaultBrowserWindowsFormsHost.Child = vaultBrowser

            LoadSavedConfiguration(config)
            ' Each content change refreshes the status line and enables OK only while something is
            ' selected.
            AddHandler vaultBrowser.ContentChanged, Sub()
                                                        DisplayStatus()
                                                        OkButtonEnabled = vaultBrowser.NavigationModel.SelectedContent?.Any()
                                                    End Sub
        End Sub

        ''' <summary>
        ''' Appends a new property row tied to the current entity type. The check allows rows only
        ''' while there are at most three, so the list holds at most four; for example, with four
        ''' rows nothing is added.
        ''' </summary>
        Private Sub AddNewSearchForProperty()
            If Me.VaultPropertyForSearchControlViewModels.Count <= 3 Then
                Dim vaultPropertyForSearchControlViewModel = New VaultPropertyForSearchControlViewModel(_selectedLookForEntityType.Id)
                AddHandler vaultPropertyForSearchControlViewModel.PropertyChanged, AddressOf OnVaultPropertyForSearchControlViewModelPropertyChanged
                Me.VaultPropertyForSearchControlViewModels.Add(vaultPropertyForSearchControlViewModel)
            End If
        End Sub

        ''' <summary>
        ''' Builds text such as "12 Objects (3 selected)". With no content or no selection, the
        ''' counts fall back to 0, giving "0 Objects (0 selected)".
        ''' </summary>
        Public Sub DisplayStatus()
            Dim status As String = CStr(0)
            If VaultBrowser.NavigationModel.Content IsNot Nothing AndAlso VaultBrowser.NavigationModel.Content.Any() Then
                status = CStr(VaultBrowser.NavigationModel.Content.Count())
            End If
            status &= " Objects (" & If(VaultBrowser.NavigationModel.SelectedContent Is Nothing, 0, VaultBrowser.NavigationModel.SelectedContent.Count()) & " selected)"
            StatusText = status
        End Sub

        ''' <summary>
        ''' Reacts to edits in any property row. The handler is attached to every row in
        ''' AddNewSearchForProperty.
        ''' </summary>
        Private Sub OnVaultPropertyForSearchControlViewModelPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            Select Case e.PropertyName
                Case "SelectedVaultProperty"
                    ' The first time a row gets a property, a fresh empty row is appended below
                    ' it. HasSublist stops a second row from being added when the same row's
                    ' property is changed again.
                    If DirectCast(sender, VaultPropertyForSearchControlViewModel).HasSublist = False Then
                        AddNewSearchForProperty()
                        DirectCast(sender, VaultPropertyForSearchControlViewModel).HasSublist = True
                    End If
                Case "SearchText"
                    ' Typing in a row clears the basic text and locks the basic box until every
                    ' row is blank, so the two search modes are never filled at the same time.
                    BasicSearchText = String.Empty
                    BasicSearchTextBoxEnabled = VaultPropertyForSearchControlViewModels.All(Function(x) String.IsNullOrWhiteSpace(x.SearchText))
                    ' Search is enabled only when the row that changed has a property and at least
                    ' one row has text.
                    SearchButtonEnabled = DirectCast(sender, VaultPropertyForSearchControlViewModel).SelectedVaultProperty IsNot Nothing AndAlso VaultPropertyForSearchControlViewModels.Any(Function(x) Not String.IsNullOrWhiteSpace(x.SearchText))
            End Select
        End Sub

        ''' <summary>
        ''' Creates the default browser used when Initialize gets none: configuration named "Find",
        ''' five column entries ("Name" appears twice, with different flags), multi-select, download
        ''' and open enabled, details view filling its host.
        ''' </summary>
        Public Function GetNewVaultBrowser() As VaultBrowserControl
            Dim columns As List(Of KeyValuePair(Of String, Boolean)) = {
                New KeyValuePair(Of String, Boolean)("EntityIcon", False),
                New KeyValuePair(Of String, Boolean)("Name", False),
                New KeyValuePair(Of String, Boolean)("State", False),
                New KeyValuePair(Of String, Boolean)("Comment", False),
                New KeyValuePair(Of String, Boolean)("Name", True)
            }.ToList()

            Dim VaultBrowserConfig = New Models.Controls.VaultBrowser.VaultBrowserConfiguration("Find", columns)
            With VaultBrowserConfig
                .MultiSelect = True
                .DownloadEntity = True
                .OpenEntity = True
            End With

            Dim browser = New VaultBrowserControl(VaultBrowserConfig)
            browser.OptionsBehavior.View = VaultBrowserControl.BehaviorOptions.ViewStyle.Details
            browser.Dock = System.Windows.Forms.DockStyle.Fill
            Return browser
        End Function


        ''' <summary>
        ''' Adds a Must condition on "Custom Object Name", whose text is the entity type's name,
        ''' only when the type Id is "CUSTENT". It skips the add when a condition on that property
        ''' already exists, so repeated calls add it once.
        ''' </summary>
        Public Sub AddCustomEntitySearchFilter(lookForEntityType As EntityType, ByRef searchCondition As SearchConditionList)
            If lookForEntityType.Id = "CUSTENT" AndAlso Not searchCondition.SearchConditions.Any(Function(c) c.PropertyName = "Custom Object Name") Then
                Dim customEntitySearchCondition = New SearchCondition() With {
                    .Name = "Only " & lookForEntityType.Name,
                    .PropertyName = "Custom Object Name",
                    .PropertyType = PropertySearchType.SingleProperty,
                    .SearchOperator = 3,
                    .SearchRule = SearchRuleType.Must,
                    .SearchText = lookForEntityType.Name
                }
                searchCondition.SearchConditions.Add(customEntitySearchCondition)
            End If
        End Sub

        Public Function BrowseSearchTargetFolder() As String
            ' The dialog allows one selection, and only folders ("FLDR") can be acted on, which is
            ' what makes the cast to Folder below hold.
            Dim settings As New SelectEntitySettings With {
                .PersistenceKey = "SelectSearchFolder",
                .MultipleSelect = False
            }
            settings.ConfigureRevisions(False, False, False)
            settings.ConfigureActionButtons("Select")
            settings.DialogCaption = "Choose folder for search"
            settings.SelectionTextLabel = "Folder name: "
            settings.ClearTextBoxOnNonActionableEntity = True
            settings.ActionableEntityClassIds.AddRange({"FLDR"})


            Dim result As SelectEntityResults = SelectEntity(VaultService.Connection, settings)
            ' A cancelled dialog or an empty selection returns String.Empty, which
            ' BrowseSearchFolder treats as "keep the current folder".
            If result IsNot Nothing AndAlso result.SelectedEntities.Any() Then
                Return DirectCast(result.SelectedEntities.First(), Currency.Entities.Folder).FullName
            Else
                Return String.Empty
            End If
        End Function

        ''' <summary>
        ''' Turns every filled property row into a CONTAINS condition in one list, targeting the
        ''' current entity type, root folder and obsolete flag. For example, rows Title="bolt" and
        ''' Description="" produce a single condition on Title.
        ''' </summary>
        Public Sub ExecuteBasicSearchMultipleProperties()

            Dim searchCondition = New SearchConditionList() With {
                                .EntityClassId = SelectedLookForEntityId,
                                .InternalEntityClassId = SelectedLookForEntityInternalId,
                                .RootFolder = LookInPath,
                                .IncludeObsolete = ActiveSearch.IncludeObsolete
            }
            For Each vaultProperty In VaultPropertyForSearchControlViewModels
                If vaultProperty.SelectedVaultProperty IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(vaultProperty.SearchText) Then
                    Dim newSearchCondition = New SearchCondition() With {
                            .SearchOperator = SearchConditionValidator.CONTAINS.Code,
                            .PropertyName = vaultProperty.SelectedVaultProperty.DisplayName,
                            .PropertyType = PropertySearchType.SingleProperty,
                            .SearchText = vaultProperty.SearchText
                        }
                    searchCondition.SearchConditions.Add(newSearchCondition)
                    ' Called for each qualifying row, but the duplicate check inside adds the
                    ' custom-object filter only once.
                    AddCustomEntitySearchFilter(SelectedLookForEntityType, searchCondition)
                End If
            Next

            ' If no row has both a property and text, nothing is searched and the browser is not
            ' put into loading state.
            If searchCondition.SearchConditions.Any() Then
                VaultBrowser.NavigationModel.SetContentLoading()
                VaultBrowser.LoadSearch(searchCondition)
            End If
        End Sub
        ''' <summary>
        ''' Runs one CONTAINS search across all properties for BasicSearchText; blank or whitespace
        ''' text does nothing.
        ''' </summary>
        Public Sub ExecuteBasicSearch()
            If Not String.IsNullOrWhiteSpace(BasicSearchText) Then
                VaultBrowser.NavigationModel.SetContentLoading()
                ' Recent searches are compared case-insensitively, so "Bolt" is not added when
                ' "BOLT" is already listed. The list reaches disk only when a saved search is
                ' later saved or deleted, since that is where the configuration is serialized.
                If Not Configuration.RecentBasicSearches.Any(Function(x) x.ToUpper() = BasicSearchText.ToUpper()) Then Configuration.RecentBasicSearches.Add(BasicSearchText)
                Dim searchCondition = New SearchConditionList() With {
                        .EntityClassId = SelectedLookForEntityId,
                        .InternalEntityClassId = SelectedLookForEntityInternalId,
                        .RootFolder = LookInPath,
                        .IncludeObsolete = ActiveSearch.IncludeObsolete
                    }
                Dim basicSearchCondition = New SearchCondition() With {
                    .SearchOperator = SearchConditionValidator.CONTAINS.Code,
                    .PropertyType = PropertySearchType.AllProperties,
                    .SearchText = BasicSearchText
                }
                searchCondition.SearchConditions.Add(basicSearchCondition)
                AddCustomEntitySearchFilter(SelectedLookForEntityType, searchCondition)
                VaultBrowser.LoadSearch(searchCondition)
            End If
        End Sub

        ''' <summary>
        ''' Always prompts for a name. A cancelled or blank name (InputBox returns an empty string)
        ''' saves nothing.
        ''' </summary>
        Public Sub SaveSearchAs()
            If Not ActiveSearch.SearchConditions.Any() Then
                MessageBox.Show("No search conditions in active advanced search", "No conditions", MessageBoxButton.OK, MessageBoxImage.Error)
            Else
                Dim newSearchName = InputBox("Enter name for search", "Enter name for search", String.Empty)
                If Not String.IsNullOrWhiteSpace(newSearchName) Then
                    ' Deep copy, so later edits to the active search do not change the stored one
                    ' until it is saved again.
                    Dim newSearch = ActiveSearch.DeepCopy()
                    newSearch.Name = newSearchName
                    SaveNewSearch(newSearch)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Saves under the active search's existing name, which is set when it was loaded from a
        ''' saved search, so that entry is overwritten. It prompts only when the search has no name
        ''' yet.
        ''' </summary>
        Public Sub SaveSearch()
            If Not ActiveSearch.SearchConditions.Any() Then
                MessageBox.Show("No search conditions in active advanced search", "No conditions", MessageBoxButton.OK, MessageBoxImage.Error)
            Else
                Dim newSearch = ActiveSearch.DeepCopy()

                If String.IsNullOrWhiteSpace(newSearch.Name) Then
                    Dim newSearchName = InputBox("Enter name for search", "Enter name for search", String.Empty)
                    If String.IsNullOrWhiteSpace(newSearchName) Then Return
                    newSearch.Name = newSearchName
                End If

                SaveNewSearch(newSearch)

            End If
        End Sub
        ''' <summary>
        ''' Replaces any saved search with the exact same name (case-sensitive), rebuilds the bound
        ''' list sorted by name, and writes the whole configuration, including recent basic
        ''' searches, to ConfigurationPath.
        ''' </summary>
        Public Sub SaveNewSearch(newSearch As SearchConditionList)
            Configuration.SavedAdvancedSearches.RemoveAll(Function(s) s.Name = newSearch.Name)
            Configuration.SavedAdvancedSearches.Add(newSearch)
            SavedSearches.Clear()
            Configuration.SavedAdvancedSearches.OrderBy(Function(x) x.Name).ToList().ForEach(Sub(x) SavedSearches.Add(x))
            SerializeToJsonString(Configuration, ConfigurationPath)
        End Sub
        Public Sub DeleteSelectedSavedSearch()
            ' The name is read first, so the configuration entry is matched by name rather than by
            ' instance. The copy shown in SavedSearches is then removed by instance.
            Dim name = SelectedSavedSearch.Name
            Configuration.SavedAdvancedSearches.RemoveAll(Function(s) s.Name = name)
            SerializeToJsonString(Configuration, ConfigurationPath)
            SavedSearches.Remove(SelectedSavedSearch)
        End Sub

        ''' <summary>
        ''' Fills the property combo with the entity class's definitions that pass IsAct, sorted by
        ''' DispName. First() requires at least one; an empty result throws.
        ''' </summary>
        Public Sub ReloadProperties(entityClassId As String)
            VaultProperties.Clear()
            VaultService(entityClassId).Where(Function(pd) pd.IsAct).OrderBy(Function(pd) pd.DispName).Select(Function(pd) New ComboBoxItems.PropertyDefinition(pd)).ToList().ForEach(Sub(x) VaultProperties.Add(x))
            SelectedVaultProperty = VaultProperties.First()
        End Sub

        ''' <summary>
        ''' The same condition instance sits in both ActiveSearch and SearchConditions, so it is
        ''' removed from both to keep them in step. Nothing happens when no condition is selected.
        ''' </summary>
        Public Sub RemoveSelectedSearchCondition()
            If SelectedSearchCondition IsNot Nothing Then
                ActiveSearch.SearchConditions.Remove(SelectedSearchCondition)
                SearchConditions.Remove(SelectedSearchCondition)
                ToggleControlState()
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds the selected condition from the editor fields that selecting it loaded. The
        ''' replacement goes to the end of the list, not to the original position.
        ''' </summary>
        Public Sub ReplaceSelectedSearchCondition()
            RemoveSelectedSearchCondition()
            AddSearchCondition()
        End Sub
        Public Sub AddSearchCondition()
            ' The display name joins property, operator and text, for example "Title" + "contains"
            ' + "bolt" gives "Title contains bolt".
            Dim newSearchConditionName = SelectedVaultProperty.PropertyDefiniton.DispName & " " & SelectedValidationCondition.DisplayName & " " & AdvancedSearchText
            Dim searchCondition = New SearchCondition(SelectedVaultProperty.PropertyDefiniton.DispName, newSearchConditionName) With {
            .SearchOperator = SelectedValidationCondition.Code,
            .SearchText = AdvancedSearchText
            }
            ' One instance is added to both lists, which keeps true the shared-instance rule that
            ' RemoveSelectedSearchCondition relies on.
            SearchConditions.Add(searchCondition)
            ActiveSearch.SearchConditions.Add(searchCondition)
            ToggleControlState()
        End Sub
        Public Sub ToggleControlState()
            ' Search is enabled in three cases: on the advanced tab (index 1) with at least one
            ' condition; on the basic tab (index 0) with no basic text but some property-row text;
            ' or whenever basic text is present, whatever the tab.
            SearchButtonEnabled = (ActiveSearch.SearchConditions.Any() AndAlso SearchTabControlSelectedIndex = 1) OrElse (String.IsNullOrEmpty(BasicSearchText) AndAlso VaultPropertyForSearchControlViewModels.Any(Function(x) Not String.IsNullOrWhiteSpace(x.SearchText)) AndAlso SearchTabControlSelectedIndex = 0) OrElse Not String.IsNullOrEmpty(BasicSearchText)
        End Sub

        ''' <summary>
        ''' A saved file on disk takes precedence over the passed configuration. Validators and
        ''' supported entities still always come from the passed one, so the code can change them
        ''' without the stored file overriding them.
        ''' </summary>
        Public Sub LoadSavedConfiguration(config As SearchControlConfiguration)
            If IO.File.Exists(ConfigurationPath) Then
                Dim parsedConfig As SearchControlConfiguration = DeserializeJsonStringFromDisc(Of SearchControlConfiguration)(ConfigurationPath)
                ' Drops saved searches whose entity is no longer supported; both the Id and the
                ' InternalId must match a supported entity.
                parsedConfig.SavedAdvancedSearches.RemoveAll(Function(x) Not config.SupportedSearchEntities.Any(Function(x1) x.EntityClassId = x1.Id AndAlso x.InternalEntityClassId = x1.InternalId))
                Me.Configuration = parsedConfig
                Configuration.SearchConditionValidators = config.SearchConditionValidators
                Configuration.SupportedSearchEntities = config.SupportedSearchEntities
            Else
                Me.Configuration = config
            End If

            ' Collections are appended to without being cleared, which fits the single call made
            ' from Initialize.
            Configuration.SavedAdvancedSearches.OrderBy(Function(x) x.Name).ToList().ForEach(Sub(x) SavedSearches.Add(x))
            Configuration.SupportedSearchEntities.ForEach(Sub(x) LookForEntityTypes.Add(x))
            Configuration.SearchConditionValidators.ForEach(Sub(x) ValidationConditions.Add(x))
            LookInPath = Configuration.RootFolder
            SelectedValidationCondition = ValidationConditions.FirstOrDefault()
            ' Selecting the first entity type fires its setter, which loads properties, resets
            ' conditions and adds the first property row. An empty supported-entity list throws
            ' here.
            SelectedLookForEntityType = LookForEntityTypes.First()
        End Sub

#End Region

#Region "Properties"

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property DialogResult As DialogResult
        Public Property SelectedEntities As List(Of IEntity)
        ''' <summary>
        ''' A field whose name matches its type. It is indexed by entity class Id in
        ''' ReloadProperties and supplies the connection and vault name.
        ''' </summary>
        Friend VaultService As VaultService
        Public VaultBrowser As VaultBrowserControl

        Public Property Configuration As SearchControlConfiguration
        Friend Property ConfigurationPath As String
        Friend MainWindow As Window

        Public Property SavedSearches As ObservableCollection(Of SearchConditionList)
        Public Property ValidationConditions As ObservableCollection(Of SearchConditionValidator)
        Public Property SelectedValidationCondition As SearchConditionValidator
        Public Property LookForEntityTypes As ObservableCollection(Of EntityType)

        Public Property ReplaceSearchConditionButtonEnabled As Boolean
        Public Property RemoveSearchConditionButtonEnabled As Boolean

        Public Property VaultProperties As ObservableCollection(Of ComboBoxItems.PropertyDefinition)
        Public Property SelectedVaultProperty As ComboBoxItems.PropertyDefinition
        Public Property VaultPropertyForSearchControlViewModels As ObservableCollection(Of VaultPropertyForSearchControlViewModel)

        Public Property LookInPath As String
        Public Property StatusText As String
        Public Property BasicSearchText As String
        Public Property AdvancedSearchText As String
        Public Property BrowseButtonEnabled As Boolean
        Public Property DeleteSavedSearchButtonEnabled As Boolean
        Public Property SearchButtonEnabled As Boolean
        Public Property StopSearchButtonEnabled As Boolean
        Public Property OkButtonEnabled As Boolean
        Public Property CancelButtonEnabled As Boolean
        Public Property BasicSearchTextBoxEnabled As Boolean
        Public Property MainToolbarDockPanelVisible As Boolean
        Public Property AdvancedTabItemVisible As Boolean
        Public Property SearchPropertiesVisibile As Boolean
        Public Property OkButtonVisible As Boolean
        Public Property CancelButtonVisible As Boolean
        Public Property SearchTabControlSelectedIndex As Integer

        Public Property VaultBrowserWindowsFormsHost As WindowsFormsHost

        Public Property SearchConditions As ObservableCollection(Of SearchCondition)

        Private _selectedSearchCondition As SearchCondition
        ''' <summary>
        ''' Selecting a condition copies its property, operator and text into the editor fields, so
        ''' Replace works on them. The condition's property must still exist in VaultProperties and
        ''' its operator in ValidationConditions, or First throws.
        ''' </summary>
        Public Property SelectedSearchCondition As SearchCondition
            Get
                Return _selectedSearchCondition
            End Get
            Set(value As SearchCondition)
                _selectedSearchCondition = value
                ToggleControlState()
                If _selectedSearchCondition IsNot Nothing Then
                    SelectedVaultProperty = VaultProperties.First(Function(x) x.PropertyDefiniton.DispName = _selectedSearchCondition.PropertyName)
                    SelectedValidationCondition = ValidationConditions.First(Function(x) x.DisplayName = SearchConditionValidator.GetCondition(_selectedSearchCondition.SearchOperator).DisplayName)
                    AdvancedSearchText = _selectedSearchCondition.SearchText
                End If
                ReplaceSearchConditionButtonEnabled = _selectedSearchCondition IsNot Nothing
                RemoveSearchConditionButtonEnabled = _selectedSearchCondition IsNot Nothing
            End Set
        End Property

        Private _selectedLookForEntityType As EntityType
        ''' <summary>
        ''' Switching entity type clears every condition and property row, retargets ActiveSearch,
        ''' empties the browser, and allows folder browsing only for "FILE".
        ''' </summary>
        Public Property SelectedLookForEntityType As EntityType
            Get
                Return _selectedLookForEntityType
            End Get
            Set(value As EntityType)
                ' The field is set first because the ActiveSearch getter and
                ' AddCustomEntitySearchFilter below read the new type.
                _selectedLookForEntityType = value
                ReloadProperties(_selectedLookForEntityType.Id)
                SearchConditions.Clear()
                ActiveSearch.SearchConditions.Clear()
                ActiveSearch.EntityClassId = _selectedLookForEntityType.Id
                ActiveSearch.InternalEntityClassId = _selectedLookForEntityType.InternalId
                AddCustomEntitySearchFilter(SelectedLookForEntityType, ActiveSearch)
                VaultBrowser.NavigationModel.RemoveContent(VaultBrowser.NavigationModel.Content)
                BrowseButtonEnabled = _selectedLookForEntityType.Id = "FILE"
                VaultPropertyForSearchControlViewModels.Clear()
                ' Leaves exactly one empty property row for the new type.
                AddNewSearchForProperty()
            End Set
        End Property

        ''' <summary>
        ''' Lets a type be chosen by its Id. Setting it goes through the full
        ''' SelectedLookForEntityType reset, and an unknown Id throws in First.
        ''' </summary>
        Public Property SelectedLookForEntityId As String
            Get
                Return SelectedLookForEntityType.Id
            End Get
            Set(value As String)
                SelectedLookForEntityType = LookForEntityTypes.First(Function(x) x.Id = value)
            End Set
        End Property

        ''' <summary>
        ''' Same as SelectedLookForEntityId, but matched by InternalId.
        ''' </summary>
        Public Property SelectedLookForEntityInternalId As String
            Get
                Return SelectedLookForEntityType.InternalId
            End Get
            Set(value As String)
                SelectedLookForEntityType = LookForEntityTypes.First(Function(x) x.InternalId = value)
            End Set
        End Property

        Private _activeSearch As SearchConditionList
        ''' <summary>
        ''' Created lazily from the current entity Id, root folder and obsolete flag. After it is
        ''' set to Nothing, the next read builds a fresh empty search.
        ''' </summary>
        Public Property ActiveSearch As SearchConditionList
            Get
                If _activeSearch Is Nothing Then
                    _activeSearch = New SearchConditionList() With {
                        .EntityClassId = SelectedLookForEntityId,
                        .RootFolder = LookInPath,
                        .IncludeObsolete = _includeObsoleteIsChecked
                    }
                End If
                Return _activeSearch
            End Get
            Set(value As SearchConditionList)
                _activeSearch = value
            End Set
        End Property

        Private _selectedSavedSearch As SearchConditionList
        ''' <summary>
        ''' Selecting a saved search loads a deep copy as the active search and switches to the
        ''' advanced tab. Selecting Nothing discards the active search so a new empty one is built
        ''' on next read.
        ''' </summary>
        Public Property SelectedSavedSearch As SearchConditionList
            Get
                Return _selectedSavedSearch
            End Get
            Set(value As SearchConditionList)
                _selectedSavedSearch = value
                If value Is Nothing Then
                    ActiveSearch = value
                    DeleteSavedSearchButtonEnabled = False
                Else
                    Dim savedSearchCopy = value.DeepCopy()
                    DeleteSavedSearchButtonEnabled = True
                    ' The InternalId is preferred, because it identifies the entity more narrowly
                    ' than the Id; the Id is the fallback when it is empty.
                    If Not String.IsNullOrEmpty(savedSearchCopy.InternalEntityClassId) Then
                        SelectedLookForEntityInternalId = savedSearchCopy.InternalEntityClassId
                    Else
                        SelectedLookForEntityId = savedSearchCopy.EntityClassId
                    End If
                    ' Setting the entity type above has already cleared conditions, so they are
                    ' loaded only afterwards. ActiveSearch is replaced by the copy at the end, so
                    ' the copy keeps its own conditions and obsolete flag.
                    IncludeObsoleteIsChecked = value.IncludeObsolete
                    SearchConditions.Clear()
                    If savedSearchCopy.SearchConditions.Any() Then
                        savedSearchCopy.SearchConditions.ForEach(Sub(x) SearchConditions.Add(x))
                        ' Selecting the first condition fills the editor fields with it.
                        SelectedSearchCondition = SearchConditions.First()
                    End If
                    ActiveSearch = savedSearchCopy
                    SearchTabControlSelectedIndex = 1
                    VaultBrowser.NavigationModel.RemoveContent(VaultBrowser.NavigationModel.Content)
                    ToggleControlState()
                End If
            End Set
        End Property

        Private _includeObsoleteIsChecked As Boolean
        ''' <summary>
        ''' Keeps the checkbox and the active search's IncludeObsolete flag in step.
        ''' </summary>
        Public Property IncludeObsoleteIsChecked As Boolean
            Get
                Return _includeObsoleteIsChecked
            End Get
            Set(value As Boolean)
                _includeObsoleteIsChecked = value
                ActiveSearch.IncludeObsolete = value
            End Set
        End Property

#End Region

#Region "Commands"

        Private _saveSearchCommand As RelayCommand
        Private _saveSearchAsCommand As RelayCommand
        Private _deleteSearchAsCommand As RelayCommand
        Private _browseSearchFolderCommand As RelayCommand
        Private _addSearchConditionCommand As RelayCommand
        Private _removeSearchConditionCommand As RelayCommand
        Private _replaceSearchConditionCommand As RelayCommand
        Private _searchCommand As RelayCommand
        Private _stopSearchCommand As RelayCommand
        Private _okCommand As RelayCommand
        Private _cancelCommand As RelayCommand

        Public ReadOnly Property SaveSearchCommand As RelayCommand
            Get
                ' Each command is created on first read through AssignCommand and reused after
                ' that.
                Return If(_saveSearchCommand, AssignCommand(Of RelayCommand)(_saveSearchCommand, New RelayCommand(AddressOf SaveSearchSub)))
            End Get
        End Property
        Private Sub SaveSearchSub()
            SaveSearch()
        End Sub
        Public ReadOnly Property SaveSearchAsCommand As RelayCommand
            Get
                Return If(_saveSearchAsCommand, AssignCommand(Of RelayCommand)(_saveSearchAsCommand, New RelayCommand(AddressOf SaveSearchAsSub)))
            End Get
        End Property
        Private Sub SaveSearchAsSub()
            SaveSearchAs()
        End Sub
        Public ReadOnly Property DeleteSearchAsCommand As RelayCommand
            Get
                Return If(_deleteSearchAsCommand, AssignCommand(Of RelayCommand)(_deleteSearchAsCommand, New RelayCommand(AddressOf DeleteSearchAsSub)))
            End Get
        End Property
        Private Sub DeleteSearchAsSub()
            DeleteSelectedSavedSearch()
        End Sub
        Public ReadOnly Property BrowseSearchFolderCommand As RelayCommand
            Get
                Return If(_browseSearchFolderCommand, AssignCommand(Of RelayCommand)(_browseSearchFolderCommand, New RelayCommand(AddressOf BrowseSearchFolder)))
            End Get
        End Property
        Private Sub BrowseSearchFolder()
            Dim folder = BrowseSearchTargetFolder()
            If Not String.IsNullOrEmpty(folder) Then
                LookInPath = folder
                ActiveSearch.RootFolder = folder
            End If
        End Sub

        Public ReadOnly Property AddSearchConditionCommand As RelayCommand
            Get
                Return If(_addSearchConditionCommand, AssignCommand(Of RelayCommand)(_addSearchConditionCommand, New RelayCommand(AddressOf AddSearchConditionSub)))
            End Get
        End Property
        Private Sub AddSearchConditionSub()
            AddSearchCondition()
        End Sub
        Public ReadOnly Property RemoveSearchConditionCommand As RelayCommand
            Get
                Return If(_removeSearchConditionCommand, AssignCommand(Of RelayCommand)(_removeSearchConditionCommand, New RelayCommand(AddressOf RemoveSearchCondition)))
            End Get
        End Property
        Private Sub RemoveSearchCondition()
            RemoveSelectedSearchCondition()
        End Sub
        Public ReadOnly Property ReplaceSearchConditionCommand As RelayCommand
            Get
                Return If(_replaceSearchConditionCommand, AssignCommand(Of RelayCommand)(_replaceSearchConditionCommand, New RelayCommand(AddressOf ReplaceSearchCondition)))
            End Get
        End Property
        Private Sub ReplaceSearchCondition()
            ReplaceSelectedSearchCondition()
        End Sub

        Public Property SearchCommand As RelayCommand
            Get
                Return If(_searchCommand, AssignCommand(Of RelayCommand)(_searchCommand, New RelayCommand(AddressOf Search)))
            End Get
            Set(value As RelayCommand)
                _searchCommand = value
            End Set
        End Property
        ''' <summary>
        ''' The advanced tab runs ActiveSearch as it is. On the basic tab, the property rows win
        ''' whenever any row has text; otherwise the basic text search runs.
        ''' </summary>
        Private Sub Search()
            If SearchTabControlSelectedIndex = 1 Then
                VaultBrowser.LoadSearch(ActiveSearch)
            ElseIf VaultPropertyForSearchControlViewModels.Any(Function(y) Not String.IsNullOrEmpty(y.SearchText)) Then
                ExecuteBasicSearchMultipleProperties()
            Else
                ExecuteBasicSearch()
            End If
        End Sub
        Public ReadOnly Property StopSearchCommand As RelayCommand
            Get
                Return If(_stopSearchCommand, AssignCommand(Of RelayCommand)(_stopSearchCommand, New RelayCommand(AddressOf StopSearch)))
            End Get
        End Property
        Private Sub StopSearch()
            MessageBox.Show("Not implemented")
        End Sub
        Public ReadOnly Property OkCommand As RelayCommand
            Get
                Return If(_okCommand, AssignCommand(Of RelayCommand)(_okCommand, New RelayCommand(AddressOf Ok)))
            End Get
        End Property
        ''' <summary>
        ''' Copies the browser's selection into SelectedEntities for the caller, sets DialogResult
        ''' to OK, and closes the window if one was given to Initialize.
        ''' </summary>
        Private Sub Ok()
            If VaultBrowser.NavigationModel.SelectedContent IsNot Nothing AndAlso VaultBrowser.NavigationModel.SelectedContent.Any() Then
                SelectedEntities.AddRange(VaultBrowser.NavigationModel.SelectedContent)
            End If
            DialogResult = Zalnomex.Common.Enums.DialogResult.OK
            If MainWindow IsNot Nothing Then MainWindow.Close()
        End Sub

        Public ReadOnly Property CancelCommand As RelayCommand
            Get
                Return If(_cancelCommand, AssignCommand(Of RelayCommand)(_cancelCommand, New RelayCommand(AddressOf Cancel)))
            End Get
        End Property
        ''' <summary>
        ''' Leaves SelectedEntities untouched and reports Cancel to the caller.
        ''' </summary>
        Private Sub Cancel()
            DialogResult = Zalnomex.Common.Enums.DialogResult.Cancel
            If MainWindow IsNot Nothing Then MainWindow.Close()
        End Sub

#End Region

    End Class
End Namespace
