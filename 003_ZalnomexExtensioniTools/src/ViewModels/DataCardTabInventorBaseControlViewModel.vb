' Shows and edits Vault property values for the selected Inventor document, reading and writing
' its iProperties through the Vault content-source property mappings. Setting
' SelectedInventorDocument resolves the matching Vault file, makes it SelectedEntity, clears the
' cached properties and content provider, and calls LoadiProperties. LoadiProperties uses the
' content provider check, which lazily fetches the file's properties and definition infos through
' SelectedEntityProperties, then pushes mapped document values into the card controls. The indexer
' turns a Vault definition into its file-level mappings. SaveProperties writes control values back
' into the document, and sends any control not written there to Vault as unmapped values.
Imports System.Windows
Imports System.Windows.Input
Imports Inventor
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Common.Vault.Interfaces
Imports Zalnomex.Common.Inventor.Views.Controls
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
Public Class DataCardTabInventorBaseControlViewModel
    Inherits DataCardTabVaultBaseControlViewModel

    ''' <summary>
    ''' Holds the most recently constructed instance. Each New overwrites it, so Instance returns
    ''' whichever view model was created last, or Nothing before the first.
    ''' </summary>
    Private Shared _instance As DataCardTabInventorBaseControlViewModel
    Public Shared ReadOnly Property Instance As DataCardTabInventorBaseControlViewModel
        Get
            Return _instance
        End Get
    End Property

    Public Sub New()
        ' Starts empty rather than Nothing. The real definition infos are filled in by the
        ' SelectedEntityProperties getter when it first fetches properties.
        SelectedEntityPropertyDefinitionInformations = Enumerable.Empty(Of PropDefInfo)()
        _instance = Me
    End Sub

    Private _SelectedEntityPropertyDefinitionInformations As IEnumerable(Of PropDefInfo)
    Public Property SelectedEntityPropertyDefinitionInformations As IEnumerable(Of PropDefInfo)
        Get
            Return _SelectedEntityPropertyDefinitionInformations
        End Get
        Set(value As IEnumerable(Of PropDefInfo))
            ' Assigning the same sequence instance again is ignored and raises no notification.
            If Equals(SelectedEntityPropertyDefinitionInformations, value) Then Exit Property
            _SelectedEntityPropertyDefinitionInformations = value
            OnPropertyChanged(NameOf(SelectedEntityPropertyDefinitionInformations))
        End Set
    End Property

    Private __selectedEntityProperties As IEnumerable(Of PropInst)
    ''' <summary>
    ''' Setting this private wrapper, including to Nothing when a new document is chosen, also
    ''' notifies the content provider and the save command, because both depend on the cached
    ''' properties.
    ''' </summary>
    Private Property _selectedEntityProperties As IEnumerable(Of PropInst)
        Get
            Return __selectedEntityProperties
        End Get
        Set(value As IEnumerable(Of PropInst))
            If Equals(_selectedEntityProperties, value) Then Exit Property
            __selectedEntityProperties = value
            OnPropertyChanged(NameOf(SelectedEntityProperties))
            OnPropertyChanged(NameOf(SelectedEntityContentProvider))
            OnPropertyChanged(NameOf(SavePropertiesCommand))
            OnPropertyChanged(NameOf(_selectedEntityProperties))
        End Set
    End Property

    ''' <summary>
    ''' The getter loads lazily. The first read after the cache is cleared fetches the current
    ''' iteration's values for every property definition of the entity class. As a side effect it
    ''' refreshes SelectedEntityPropertyDefinitionInformations, which the indexer queries.
    ''' </summary>
    Public Overloads Property SelectedEntityProperties As IEnumerable(Of PropInst)
        Get
            ' The fetch reads SelectedEntity, so SelectedEntity must be set before this getter is
            ' first used. The SelectedInventorDocument setter does this before loading.
            If _selectedEntityProperties Is Nothing Then
                _selectedEntityProperties = VaultService.Connection.WebServiceManager.PropertyService.GetProperties(SelectedEntity.EntityClass.ServerId, SelectedEntity.EntityIterationId.ToSingleArray(), VaultService.PropertyDefinitions(SelectedEntity.EntityClass.ServerId).ToIds())
                SelectedEntityPropertyDefinitionInformations = VaultService.Connection.WebServiceManager.PropertyService.GetPropertyDefinitionInfosByEntityClassId(SelectedEntity.EntityClass.ServerId, Nothing)
            End If
            Return _selectedEntityProperties
        End Get
        Set(value As IEnumerable(Of PropInst))
            If Equals(SelectedEntityProperties, value) Then Exit Property
            _selectedEntityProperties = value
            OnPropertyChanged(NameOf(SelectedEntityContentProvider))
            OnPropertyChanged(NameOf(SavePropertiesCommand))
            OnPropertyChanged(NameOf(SelectedEntityProperties))
        End Set
    End Property

    Private __selectedInventorDocument As Inventor.Document
    Private Property _selectedInventorDocument As Inventor.Document
        Get
            Return __selectedInventorDocument
        End Get
        Set(value As Inventor.Document)
            If Equals(__selectedInventorDocument, value) Then Exit Property
            __selectedInventorDocument = value
            OnPropertyChanged(NameOf(SelectedInventorDocument))
            OnPropertyChanged(NameOf(SavePropertiesCommand))
            OnPropertyChanged(NameOf(_selectedInventorDocument))
        End Set
    End Property

    ''' <summary>
    ''' Selecting a document ties the tab to its Vault file, and editing is allowed only when that
    ''' file is checked out to the current user. Setting Nothing only stores it and raises
    ''' notifications.
    ''' </summary>
    Public Overloads Property SelectedInventorDocument As Inventor.Document
        Get
            Return _selectedInventorDocument
        End Get
        Set(value As Inventor.Document)
            If Equals(SelectedInventorDocument, value) Then Exit Property
            _selectedInventorDocument = value
            If _selectedInventorDocument IsNot Nothing Then
                Dim _file As Autodesk.Connectivity.WebServices.File = VaultService.GetVaultFileByWorkFolderName(_selectedInventorDocument.FullFileName)
                ' A missing file or an Id of -1 counts as not vaulted. In that case the user is
                ' told and the tabs are cleared, while SelectedEntity keeps its previous value.
                If _file IsNot Nothing AndAlso _file.Id <> -1 Then
                    SelectedEntity = _file.ToFileIteration
                    ' The cached properties and content provider belong to the previous file.
                    _selectedEntityContentProvider = Nothing
                    _selectedEntityProperties = Nothing
                    ' This call must come after the resets above, so the provider check and the
                    ' property reads use the new file instead of cached data from the previous
                    ' one.
                    LoadiProperties()
                    ' Example: a file that is not checked out, or is checked out to another user,
                    ' gives Locked True and hides the save button.
                    Locked = Not SelectedEntity.ToFileIteration.IsCheckedOutToCurrentUser
                    SavePropertiesButtonVisible = Not Locked
                Else
                    MessageBox.Show("File not vaulted yet", "File Not vaulted", MessageBoxButton.OK, MessageBoxImage.Error)
                    Tabs.Clear()
                End If
            End If
            OnPropertyChanged(NameOf(SavePropertiesCommand))
            OnPropertyChanged(NameOf(SelectedInventorDocument))
        End Set
    End Property

    ''' <summary>
    ''' Returns the mappings of one Vault property definition to file content-source properties
    ''' whose map direction is value 0 or 1, keeping only the first mapping per moniker. Example:
    ''' allowed mappings with monikers A, A and B yield two results, the first A and B. If there is
    ''' no configuration, or no FILE configuration, the result is an empty sequence.
    ''' </summary>
    Default Public ReadOnly Property PropertyWritesToFileProperties(propertyDefinition As PropDef) As IEnumerable(Of Models.VaultCadPropertyMapping)
        Get
            ' First throws when the definition is not among the loaded infos. Both callers read
            ' SelectedEntityContentProvider before reaching here, which loads the infos through
            ' SelectedEntityProperties.
            Dim _propDefInfo  = Me.SelectedEntityPropertyDefinitionInformations.First(Function(x) x.PropDef.Id = propertyDefinition.Id)
            If _propDefInfo.EntClassCtntSrcPropCfgArray Is Nothing Then Return Enumerable.Empty(Of Models.VaultCadPropertyMapping)
            Dim propertyDefinitionInformations As New List(Of PropDefInfo)
            ' Only the configuration for the FILE entity class is used; configurations for other
            ' classes are ignored.
            Dim _entConfig As EntClassCtntSrcPropCfg = _propDefInfo.EntClassCtntSrcPropCfgArray.FirstOrDefault(Function(x) x.EntClassId = "FILE")
            If _entConfig Is Nothing OrElse _entConfig.CtntSrcPropDefArray Is Nothing Then
                Return Enumerable.Empty(Of Models.VaultCadPropertyMapping)
            Else
                ' GroupBy keeps source order within each group, so taking First per moniker keeps
                ' the earliest allowed mapping.
                Dim results = _entConfig.CtntSrcPropDefArray.Where(Function(x) x.MapDirection = CType(0, AllowedMappingDirection) OrElse x.MapDirection = CType(1, AllowedMappingDirection)).GroupBy(Function(x) x.Moniker, Function(Moniker, Group) New With {Moniker, Group}).Select(Function(x) x.Group.First)
                Return results.Select(Function(x) New Models.VaultCadPropertyMapping(x)).ToArray()
            End If
        End Get
    End Property

    Private _selectedEntityContentProvider As CtntSrc
    Public ReadOnly Property SelectedEntityContentProvider As CtntSrc
        Get
            ' The provider is cached after the first lookup, until another document is selected.
            If _selectedEntityContentProvider Is Nothing Then
                ' The entity's Provider value is matched against the display names of the server's
                ' content sources. If nothing matches, the source with system name IFilter is
                ' used. First throws when no property has the system name Provider.
                Dim contentProviderFromEntity As String = SelectedEntityProperties.First(Function(x) x.ToSystemName() = "Provider").Val
                Dim providers As IEnumerable(Of CtntSrc) = VaultService.ServerConfiguration.CtntSrcArray.Where(Function(source) source.DispName = contentProviderFromEntity).Select(Function(source) source).ToArray()
                If providers.Count = 0 Then providers = VaultService.ServerConfiguration.CtntSrcArray.Where(Function(source) source.SysName = "IFilter")
                ' If even the fallback is absent, the field stays Nothing and the lookup runs
                ' again on the next read.
                _selectedEntityContentProvider = providers.FirstOrDefault
            End If
            Return _selectedEntityContentProvider
        End Get
    End Property

    ''' <summary>
    ''' Copies values from the document's property sets into every data card control, but only when
    ''' the content provider's display name contains Inventor, ignoring case. Each control's name is
    ''' matched to a Vault definition by display name, and every mapping returned by the indexer is
    ''' assigned to the control in turn. With several mappings, the last one wins, even if it read
    ''' nothing and left the value Nothing.
    ''' </summary>
    Public Sub LoadiProperties()
        Dim generalFound As Boolean = True
        If SelectedInventorDocument Is Nothing Then Exit Sub
        If Not SelectedEntityContentProvider.DispName.IndexOf("Inventor", StringComparison.OrdinalIgnoreCase) >= 0 Then Exit Sub
        For Each control As Object In AllDataCardControls
            Dim propertyName As String = GetPropertyName(control)
            ' First throws when no Vault definition has this display name. Controls that match
            ' neither case in GetPropertyName give an empty name.
            Dim _propDef = VaultService.AllPropertyDefinitions.First(Function(x) x.DispName = propertyName)
            Dim _VaultCadPropertyMappings = Me(_propDef)
            For Each _VaultCadPropertyMapping In _VaultCadPropertyMappings
                Dim _propertyValue As Object = Nothing
                ' generalFound is always True, so this branch runs when the moniker contains the
                ' fixed GUID. The value is looked up by name, and a failed lookup leaves it
                ' Nothing.
                If generalFound = _VaultCadPropertyMapping.ContentSourcePropertyDefinition.Moniker.Contains("{D5CDD505-2E9C-101B-9397-08002B2CF9AE}") Then
                    Try
                        _propertyValue = SelectedInventorDocument.PropertySets(_VaultCadPropertyMapping.DocumentTypeId)(_VaultCadPropertyMapping.PropertyName).Value
                    Catch ex As Exception
                    End Try
                ElseIf _VaultCadPropertyMapping.DocumentTypeId <> "{B725F130-47EF-101A-A5F1-02608C9EEBAC}" Then
                    ' This branch is reached for other monikers unless the set id equals the
                    ' excluded GUID, in which case nothing is read. A numeric name such as "5" is
                    ' used as a property id through ItemByPropId. Exceptions from these lookups
                    ' are not caught in this method.
                    If IsNumeric(_VaultCadPropertyMapping.PropertyName) Then
                        _propertyValue = SelectedInventorDocument.PropertySets(_VaultCadPropertyMapping.DocumentTypeId).ItemByPropId(_VaultCadPropertyMapping.PropertyName).Value
                    Else
                        _propertyValue = SelectedInventorDocument.PropertySets(_VaultCadPropertyMapping.DocumentTypeId)(_VaultCadPropertyMapping.PropertyName).Value
                    End If
                End If

                ' Select Case True runs the first matching type case. The value is held as Object
                ' and converted implicitly at run time to each target property's type.
                Select Case True
                    Case TypeOf control Is Zalnomex.Common.Vault.Views.Controls.PropertyCheckbox
                        CType(control, Zalnomex.Common.Vault.Views.Controls.PropertyCheckbox).ViewModel.IsChecked = _propertyValue
                    Case TypeOf control Is Zalnomex.Common.Vault.Views.Controls.PropertyCombobox
                        CType(control, Zalnomex.Common.Vault.Views.Controls.PropertyCombobox).ViewModel.SelectedItemId = _propertyValue
                    Case TypeOf control Is Zalnomex.Common.Vault.Views.Controls.PropertyDatepicker
                        CType(control, Zalnomex.Common.Vault.Views.Controls.PropertyDatepicker).ViewModel.SelectedDate = _propertyValue
                    Case TypeOf control Is Zalnomex.Common.Vault.Views.Controls.PropertyTextbox
                        CType(control, Zalnomex.Common.Vault.Views.Controls.PropertyTextbox).ViewModel.Text = _propertyValue
                    Case TypeOf control Is MaterialCombobox
                        CType(control, MaterialCombobox).ViewModel.SelectedAssetName = _propertyValue
                End Select
            Next
        Next
    End Sub

    ''' <summary>
    ''' Controls implementing IVaultControlExtension2 supply their own name. That case is checked
    ''' first, so a MaterialCombobox implementing it also uses its own name instead of Material.
    ''' Anything else gives an empty string.
    ''' </summary>
    Private Function GetPropertyName(control As Object) As String
        Dim propertyName = String.Empty
        Select Case True
            Case TypeOf control Is IVaultControlExtension2
                propertyName = CType(control, IVaultControlExtension2).PropertyName
            Case TypeOf control Is MaterialCombobox
                propertyName = "Material"
        End Select
        Return propertyName
    End Function

    Private _savePropertiesCommand As RelayCommand
    Public ReadOnly Property SavePropertiesCommand() As RelayCommand
        Get
            ' The command is created on first read. Later reads return the cached field, and the
            ' first read returns what AssignCommand gives back for the new command.
            Return If(_savePropertiesCommand, ProcessService.AssignCommand(_savePropertiesCommand, New RelayCommand(AddressOf SaveProperties)))
        End Get
    End Property

    ''' <summary>
    ''' Saves in two stages. First, values go into the Inventor document's property sets through the
    ''' mappings. Then every writable control not handled there is sent to Vault as unmapped values
    ''' for the selected file. savedMaterialHandles records each control already written so the
    ''' second stage skips it.
    ''' </summary>
    Public Sub SaveProperties()
        Dim generalFound As Boolean = True
        Mouse.OverrideCursor = Cursors.Wait
        Dim savedMaterialHandles As List(Of Object)

        ' Finds the first MaterialCombobox across all tabs and their property items, or Nothing if
        ' no tab contains one.
        Dim _control = Tabs.SelectMany(Function(tab) tab.Items, Function(tab, dataCardPropertiesViewModel) New With {
                                           tab, dataCardPropertiesViewModel
                                           }).SelectMany(Function(a) a.dataCardPropertiesViewModel.Items, Function(a, propertyViewModel) New With {
                                             a, propertyViewModel
                                             }).Where(Function(a) TypeOf (a.propertyViewModel.Control) Is MaterialCombobox).Select(Function(a)
                                                                                                                                       Return a.propertyViewModel.Control
                                                                                                                                   End Function).FirstOrDefault()
        savedMaterialHandles = New List(Of Object)
        ' Only part documents get the material commit. For other documents the combobox is left to
        ' the stages below.
        If _control IsNot Nothing AndAlso SelectedInventorDocument.DocumentType = ObjectTypeEnum.kPartDocumentObject Then
            savedMaterialHandles.Add(_control)
            CType(_control, MaterialCombobox).CommitValue()
        End If
        If SelectedEntityContentProvider.DispName.IndexOf("Inventor", StringComparison.OrdinalIgnoreCase) >= 0 Then
            For Each control As Object In AllWritebleDataCardControls
                Dim propertyName As String = GetPropertyName(control)
                Dim _propDef = VaultService.AllPropertyDefinitions.First(Function(x) x.DispName = propertyName)
                Dim _VaultCadPropertyMappings = Me(_propDef)
                For Each _VaultCadPropertyMapping In _VaultCadPropertyMappings
                    ' For monikers containing the fixed GUID, the value is set by name. If that
                    ' fails and the mapping allows creation, the property is added to the set
                    ' instead. Either way, Continue For skips the id and name writes below.
                    If generalFound = _VaultCadPropertyMapping.ContentSourcePropertyDefinition.Moniker.Contains("{D5CDD505-2E9C-101B-9397-08002B2CF9AE}") Then
                        Try
                            SelectedInventorDocument.PropertySets(_VaultCadPropertyMapping.DocumentTypeId)(_VaultCadPropertyMapping.PropertyName).Value = CType(control, IVaultControlExtension2).Value
                            savedMaterialHandles.Add(control)
                            Continue For
                        Catch ex As Exception
                            If _VaultCadPropertyMapping.ContentSourcePropertyDefinition.CanCreateNew Then
                                SelectedInventorDocument.PropertySets(_VaultCadPropertyMapping.DocumentTypeId).Add(CType(control, IVaultControlExtension2).Value, _VaultCadPropertyMapping.PropertyName)
                                savedMaterialHandles.Add(control)
                            End If
                            Continue For
                        End Try
                    End If
                    ' The remaining mappings are written by property id when the name is numeric,
                    ' and by name otherwise. Each successful write marks the control as handled.
                    If IsNumeric(_VaultCadPropertyMapping.PropertyName) Then
                        SelectedInventorDocument.PropertySets(_VaultCadPropertyMapping.DocumentTypeId).ItemByPropId(_VaultCadPropertyMapping.PropertyName).Value = CType(control, IVaultControlExtension2).Value
                        savedMaterialHandles.Add(control)
                    Else
                        SelectedInventorDocument.PropertySets(_VaultCadPropertyMapping.DocumentTypeId)(_VaultCadPropertyMapping.PropertyName).Value = CType(control, IVaultControlExtension2).Value
                        savedMaterialHandles.Add(control)
                    End If
                Next
            Next
        End If

        Dim propertyDefinitionInformations As New Dictionary(Of PropDef, Object)
        ' Controls already written to the document are skipped. The rest are matched to the entity
        ' class's definitions by display name, ignoring case, and a missing definition throws
        ' before anything is sent to Vault.
        For Each control In AllWritebleDataCardControls.Where(Function(x) Not savedMaterialHandles.Contains(x)).ToList
            Dim propDef = VaultService.PropertyDefinitions(SelectedEntity.EntityClass.ServerId).FirstOrDefault(Function(pd) pd.DispName.ToUpper() = control.PropertyName.ToUpper())
            If propDef IsNot Nothing Then
                propertyDefinitionInformations.Add(propDef, control.Value)
            Else
                Throw New Exception($"Property missing in vault {control.PropertyName}, unable to set value")
            End If
        Next
        ' Vault is called only when at least one control is left unhandled. First requires the
        ' call to return at least one item.
        If propertyDefinitionInformations.Any Then
            Dim revision = VaultService.Instance.SetFilePropertyValuesUnMapped(SelectedEntity, propertyDefinitionInformations, True).First()
        End If
        ShowSavedInfo()
        Mouse.OverrideCursor = Nothing
    End Sub

End Class

End Namespace
