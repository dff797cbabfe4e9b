Imports System.ComponentModel
Imports Zalnomex.Common.Extension
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Common.Vault.Views.Controls
Imports Zalnomex.Common.Vault.Views.Windows

Namespace ViewModels
    ''' <summary>
    ''' View model for the export settings panel. It covers the naming scheme, the target folder in
    ''' the vault and a file category picked through the category combobox. Every configuration
    ''' change re-announces all commands so their bindings refresh.
    ''' </summary>
    Public Class JobProcessorExportBaseConfigurationControlViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        '--------------------------------------------------------------------------------------------
        '----------------------------------------- MainControl --------------------------------------
        '--------------------------------------------------------------------------------------------

        ''' <summary>
        ''' Specifies the currently active pipeline operation configuration control
        ''' </summary>
        Public Property MainControl() As JobProcessorExportBaseConfigurationControl
            Get
                Return _MainControl
            End Get
            Set(value As JobProcessorExportBaseConfigurationControl)
                ' RemoveCategory works through MainControl, so its command is re-announced
                ' whenever the control changes.
                If Equals(_MainControl, value) Then Exit Property
                _MainControl = value
                OnPropertyChanged(NameOf(RemoveCategoryCommand))
                OnPropertyChanged(NameOf(MainControl))
            End Set
        End Property
        Private _MainControl As JobProcessorExportBaseConfigurationControl

        '--------------------------------------------------------------------------------------------
        '----------------------------------------- Configuration ------------------------------------
        '--------------------------------------------------------------------------------------------

        ''' <summary>
        ''' Specifies the currently active pipeline operation configuration
        ''' </summary>
        Private Property _configuration As JobProcessorExportBase
            Get
                Return __configuration
            End Get
            Set(value As JobProcessorExportBase)
                If Equals(__configuration, value) Then Exit Property
                __configuration = value
                OnPropertyChanged(NameOf(Configuration))
                OnPropertyChanged(NameOf(EditNamingSchemesCommand))
                OnPropertyChanged(NameOf(BrowseTargetFolderCommand))
                OnPropertyChanged(NameOf(RemoveTargetFolderCommand))
                OnPropertyChanged(NameOf(RemoveNamingSchemeCommand))
                OnPropertyChanged(NameOf(RemoveCategoryCommand))
                OnPropertyChanged(NameOf(_configuration))
            End Set
        End Property
        Private __configuration As JobProcessorExportBase
        Public Property Configuration As JobProcessorExportBase
            Get
                Return _configuration
            End Get
            Set(value As JobProcessorExportBase)
                If Equals(Configuration, value) Then Exit Property
                _configuration = value
                'Ensure that if the configuration has a selected naming scheme, the one in the NamingSchemes-collection is selected, so that it is identifiable (fix for CR-2800).
                If _configuration IsNot Nothing AndAlso _configuration.NamingScheme IsNot Nothing Then _configuration.NamingScheme = _configuration.NamingSchemes.FirstOrDefault(Function(x) x.DisplayName = _configuration.NamingScheme.DisplayName) 'The NamingScheme can not be consider to be equal when Equals is called to be checked if both objects are the same instance. Therefore the DisplayName needs to be checked.
                ' Only the naming scheme is re-matched here. If no scheme has a matching
                ' DisplayName, the selection becomes Nothing.
                OnPropertyChanged(NameOf(EditNamingSchemesCommand))
                OnPropertyChanged(NameOf(BrowseTargetFolderCommand))
                OnPropertyChanged(NameOf(RemoveTargetFolderCommand))
                OnPropertyChanged(NameOf(RemoveNamingSchemeCommand))
                OnPropertyChanged(NameOf(RemoveCategoryCommand))
                OnPropertyChanged(NameOf(Configuration))
            End Set
        End Property

#Region "Constructors"

        ''' <summary>
        ''' Loads a new view model for the passed configuration control
        ''' </summary>
        Public Sub New(mainControl As JobProcessorExportBaseConfigurationControl)
            Me.MainControl = mainControl
            ' Only categories for "FILE" are offered in the combobox.
            mainControl.CategoryCombobox.ViewModel.LoadCategories("FILE")
            ' Removing a handler that is not attached does nothing. The remove and add pair leaves
            ' at most one CategoryChanged subscription on the combobox view model.
            RemoveHandler mainControl.CategoryCombobox.ViewModel.PropertyChanged, AddressOf CategoryChanged
            AddHandler mainControl.CategoryCombobox.ViewModel.PropertyChanged, AddressOf CategoryChanged

        End Sub

        ''' <summary>
        ''' This constructor sets only Configuration. MainControl stays Nothing and no category
        ''' handler is attached, so category selection is not tracked for instances built this way.
        ''' </summary>
        Public Sub New(model As JobProcessorExportBase)
            Configuration = model
        End Sub

#End Region

        Private Sub CategoryChanged(sender As Object, e As PropertyChangedEventArgs)
            ' Reacts only to SelectedCategory changes. A Nothing selection is ignored, so clearing
            ' the combobox alone does not clear the configured category; RemoveCategory clears it
            ' explicitly.
            If e.PropertyName = NameOf(MainControl.CategoryCombobox.ViewModel.SelectedCategory) AndAlso MainControl.CategoryCombobox.ViewModel.SelectedCategory IsNot Nothing Then

                'Set the configuration property to the name of the selected category
                Configuration.Category = MainControl.CategoryCombobox.ViewModel.SelectedCategory.CategoryName
            End If
        End Sub

#Region "NamingSchemes"
        ''' <summary>
        ''' Edits the selected naming scheme
        ''' </summary>

        Public ReadOnly Property EditNamingSchemesCommand As RelayCommand = New RelayCommand(AddressOf EditNamingSchemes)

        ''' <summary>
        ''' Command Method for EditNamingSchemesCommand
        ''' </summary>
        Private Sub EditNamingSchemes()
            Dim control As New NamingSchemeConfigurationWindow()
            With control.NamingSchemeConfigurationControl.ViewModel
                ' The model-state item is offered only for Inventor model exports with
                ' IncludeModelStates on. AndAlso short-circuits, so the DirectCast runs only after
                ' the type check has passed.
                .EnableModelStateNamingSchemeItem = TypeOf Configuration Is JobProcessorExportInventorModelBase AndAlso DirectCast(Configuration, JobProcessorExportInventorModelBase).IncludeModelStates
                .EnableVaultPropertyParentItemNamingSchemeItem = True
                .NamingSchemes = Configuration.NamingSchemes
            End With
            control.ShowDialog()
        End Sub
#End Region

#Region "TargetFolder"

        ''' <summary>
        ''' Selects the target folder in vault
        ''' </summary>

        Public ReadOnly Property BrowseTargetFolderCommand As RelayCommand = New RelayCommand(AddressOf BrowseTargetFolder)

        ''' <summary>
        ''' Command Method for BrowseTargetFolderCommand
        ''' </summary>
        Private Sub BrowseTargetFolder()
            ' A Nothing result means no folder was picked, and the current target folder stays as
            ' it is.
            Dim folder = VaultService.Instance.BrowseFolder()
            If folder IsNot Nothing Then
                Configuration.TargetFolder = folder.ToFolder()
            End If
        End Sub

        ''' <summary>
        ''' Removes the target folder from the configuration
        ''' </summary>
        Public ReadOnly Property RemoveTargetFolderCommand As RelayCommand = New RelayCommand(AddressOf RemoveTargetFolder)

        ''' <summary>
        ''' Command Method for RemoveTargetFolderCommand
        ''' </summary>
        Private Sub RemoveTargetFolder()
            If Configuration IsNot Nothing Then
                Configuration.TargetFolder = Nothing
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Remove the selected naming scheme from the configuration
        ''' </summary>
        Public ReadOnly Property RemoveNamingSchemeCommand As RelayCommand = New RelayCommand(AddressOf RemoveNamingScheme)

        ''' <summary>
        ''' Command Method for RemoveNamingSchemeCommand
        ''' </summary>
        Private Sub RemoveNamingScheme()
            ' Clears only the selection. The NamingSchemes collection is untouched.
            If Configuration IsNot Nothing Then
                Configuration.NamingScheme = Nothing
            End If
        End Sub

        Public ReadOnly Property RemoveCategoryCommand As RelayCommand = New RelayCommand(AddressOf RemoveCategory)

        ''' <summary>
        '''  Command Method for RemoveCategoryCommand
        ''' </summary>
        Private Sub RemoveCategory()
            If Configuration IsNot Nothing Then
                ' The category is cleared before the combobox. The combobox change that follows
                ' carries a Nothing selection, which CategoryChanged ignores, so the cleared value
                ' stays.
                Configuration.Category = Nothing

                If MainControl IsNot Nothing Then MainControl.CategoryCombobox.ViewModel.SelectedCategory = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Raises the PropertyChanged event for the passed property
        ''' </summary>
        Protected Sub OnPropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
End Namespace
