' Supplies the editing state for one quick process configuration: the model being edited, the
' window styles it may choose from, and commands to pick an icon and to edit or clear its path and
' argument schemes. A model is given either through the model constructor or the Configuration
' property, whose setter re-points the chosen schemes at matching entries of the model's own
' scheme lists. Every command does nothing while Configuration is Nothing, which is the state
' after the control-based constructor until a model is assigned. Both scheme editors open the same
' modal PathSchemeConfigurationWindow, handing it the relevant scheme collection.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls
Imports Zalnomex.Common.Vault.Views.Windows

Namespace ViewModels
    Public Class QuickProcessBaseConfigurationControlViewModel : Implements INotifyPropertyChanged

#Region "Override PropertyChanged event"
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
#End Region

#Region "Configuration Property"
        Private WithEvents _configuration As QuickProcessBase
        Public Property Configuration As QuickProcessBase
            Get
                Return _configuration
            End Get
            Set(value As QuickProcessBase)
                ' The comparison goes through the getter, which just returns the field, so
                ' reassigning the same instance skips the re-matching below.
                If Equals(Configuration, value) Then Exit Property

                _configuration = value
                ' Replaces the selected path scheme with the first entry of PathSchemes that has
                ' the same Name, so the selection is an item of that list rather than a separate
                ' object. If no entry matches, PathScheme becomes Nothing. For example, a
                ' selection named A, with list entries A and B, ends up as the list's own A.
                If _configuration IsNot Nothing AndAlso _configuration.PathScheme IsNot Nothing Then
                    _configuration.PathScheme = _configuration.PathSchemes.FirstOrDefault(Function(x) x.Name = _configuration.PathScheme.Name)
                End If

                ' Does the same re-matching for the argument scheme against ArgumentSchemes, by
                ' Name.
                If _configuration IsNot Nothing AndAlso _configuration.ArgumentScheme IsNot Nothing Then
                    _configuration.ArgumentScheme = _configuration.ArgumentSchemes.FirstOrDefault(Function(x) x.Name = _configuration.ArgumentScheme.Name)
                End If
            End Set
        End Property
#End Region


        ''' <summary>
        ''' Only stores the control; Configuration stays Nothing until it is assigned, so the
        ''' commands do nothing until then.
        ''' </summary>
        Public Sub New(mainControl As QuickProcessBaseConfigurationControl)

            Me.MainControl = mainControl
        End Sub

        ''' <summary>
        ''' Routes the model through the Configuration setter, so scheme re-matching also happens at
        ''' construction; MainControl stays Nothing.
        ''' </summary>
        Public Sub New(model As QuickProcessBase)

            Configuration = model
        End Sub

#Region "Configuration Window styles collection"
        Private WithEvents _windowStyles As ObservableCollection(Of ProcessWindowStyle)
        Public Property WindowStyles As ObservableCollection(Of ProcessWindowStyle)
            Get
                ' Built on first read with four styles in a fixed order: Normal, Maximized,
                ' Minimized, Hidden.
                If _windowStyles Is Nothing Then
                    _windowStyles = New ObservableCollection(Of ProcessWindowStyle)
                    _windowStyles.Add(ProcessWindowStyle.Normal)
                    _windowStyles.Add(ProcessWindowStyle.Maximized)
                    _windowStyles.Add(ProcessWindowStyle.Minimized)
                    _windowStyles.Add(ProcessWindowStyle.Hidden)
                End If
                Return _windowStyles
            End Get
            Set(value As ObservableCollection(Of ProcessWindowStyle))
                If Equals(WindowStyles, value) Then Exit Property

                _windowStyles = value
            End Set
        End Property
#End Region

        Private _MainControl As QuickProcessBaseConfigurationControl
        Public Property MainControl As QuickProcessBaseConfigurationControl
            Get
                Return _MainControl
            End Get
            Set(value As QuickProcessBaseConfigurationControl)
                If Equals(_MainControl, value) Then Exit Property

                _MainControl = value
            End Set
        End Property

        Private _browseForQuickProcessIconCommand As RelayCommand
        Public ReadOnly Property BrowseForQuickProcessIconCommand As RelayCommand
            Get
                Return If(_browseForQuickProcessIconCommand, ProcessService.AssignCommand(_browseForQuickProcessIconCommand, New RelayCommand(AddressOf BrowseForQuickProcessIcon)))
            End Get
        End Property
        Private Sub BrowseForQuickProcessIcon()
            If Configuration Is Nothing Then Exit Sub

            ' The current icon is passed to the browse service, and whatever it returns replaces
            ' it.
            Configuration.Icon = ImageService.BrowseForIcon(Configuration.Icon)
        End Sub

        Private _editPathSchemesCommand As RelayCommand
        Public ReadOnly Property EditPathSchemesCommand As RelayCommand
            Get
                Return If(_editPathSchemesCommand, ProcessService.AssignCommand(_editPathSchemesCommand, New RelayCommand(AddressOf EditPathSchemes)))
            End Get
        End Property
        Private Sub EditPathSchemes()
            If Configuration Is Nothing Then Exit Sub

            Dim configurationWindow As New PathSchemeConfigurationWindow
            ' Passes the model's PathSchemes collection to the window's view model before showing
            ' it modally; ShowDialog blocks until the window closes.
            configurationWindow.PathSchemeConfigurationControl.ViewModel.PathSchemes = Configuration.PathSchemes
            configurationWindow.ShowDialog()
        End Sub

        Private _removePathSchemeCommand As RelayCommand
        Public ReadOnly Property RemovePathSchemeCommand As RelayCommand
            Get
                Return If(_removePathSchemeCommand, ProcessService.AssignCommand(_removePathSchemeCommand, New RelayCommand(AddressOf RemovePathScheme)))
            End Get
        End Property
        Private Sub RemovePathScheme()
            If Configuration Is Nothing Then Exit Sub

            ' Only clears the selection; the entry stays in PathSchemes.
            Configuration.PathScheme = Nothing
        End Sub

        Private _editArgumentSchemesCommand As RelayCommand
        Public ReadOnly Property EditArgumentSchemesCommand As RelayCommand
            Get
                Return If(_editArgumentSchemesCommand, ProcessService.AssignCommand(_editArgumentSchemesCommand, New RelayCommand(AddressOf EditArgumentSchemes)))
            End Get
        End Property
        Private Sub EditArgumentSchemes()
            If Configuration Is Nothing Then Exit Sub

            Dim configurationWindow As New PathSchemeConfigurationWindow
            ' Argument schemes are edited in the same path scheme window, which is given
            ' ArgumentSchemes instead of PathSchemes.
            configurationWindow.PathSchemeConfigurationControl.ViewModel.PathSchemes = Configuration.ArgumentSchemes
            configurationWindow.ShowDialog()
        End Sub

        Private _removeArgumentSchemeCommand As RelayCommand
        Public ReadOnly Property RemoveArgumentSchemeCommand As RelayCommand
            Get
                Return If(_removeArgumentSchemeCommand, ProcessService.AssignCommand(_removeArgumentSchemeCommand, New RelayCommand(AddressOf RemoveArgumentScheme)))
            End Get
        End Property
        Private Sub RemoveArgumentScheme()
            If Configuration Is Nothing Then Exit Sub

            ' Clears only the chosen argument scheme; ArgumentSchemes is left unchanged.
            Configuration.ArgumentScheme = Nothing
        End Sub

    End Class
End Namespace
