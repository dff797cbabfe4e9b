Imports System.ComponentModel
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Windows

Namespace ViewModels
    ''' <summary>
    ''' View model for the copy-to-disk panel. It exposes commands to edit and clear the naming and
    ''' path schemes. Every configuration change re-announces those commands so bound buttons pick
    ''' them up again.
    ''' </summary>
    Public Class JobProcessorCopyFileToDiscConfigurationControlViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        '--------------------------------------------------------------------------------------------
        '---------------------------------------- Configuration -------------------------------------
        '--------------------------------------------------------------------------------------------

        ''' <summary>
        ''' Specifies the currently active pipeline operation configuration
        ''' </summary>
        Private Property _configuration As JobProcessorCopyFileToDisc
            Get
                Return __configuration
            End Get
            Set(value As JobProcessorCopyFileToDisc)
                If Equals(__configuration, value) Then Exit Property
                __configuration = value

                OnPropertyChanged(NameOf(Configuration))
                OnPropertyChanged(NameOf(EditNamingSchemesCommand))
                OnPropertyChanged(NameOf(RemoveNamingSchemeCommand))
                OnPropertyChanged(NameOf(EditPathSchemesCommand))
                OnPropertyChanged(NameOf(RemovePathSchemeCommand))
                OnPropertyChanged(NameOf(_configuration))
            End Set
        End Property
        Private __configuration As JobProcessorCopyFileToDisc
        Public Property Configuration As JobProcessorCopyFileToDisc
            Get
                Return _configuration
            End Get
            Set(value As JobProcessorCopyFileToDisc)
                If Equals(Configuration, value) Then Exit Property
                _configuration = value

                'Ensure that if the configuration has a selected naming scheme, the one in the NamingSchemes-collection is selected, so that it is identifiable (fix for CR-2800).
                If _configuration IsNot Nothing AndAlso _configuration.NamingScheme IsNot Nothing Then _configuration.NamingScheme = _configuration.NamingSchemes.FirstOrDefault(Function(x) x.Name = _configuration.NamingScheme.Name)
                ' The path scheme is re-pointed the same way, matched by Name. If no entry in
                ' PathSchemes has that name, FirstOrDefault returns Nothing and the selection is
                ' cleared.
                If _configuration IsNot Nothing AndAlso _configuration.PathScheme IsNot Nothing Then _configuration.PathScheme = _configuration.PathSchemes.FirstOrDefault(Function(x) x.Name = _configuration.PathScheme.Name)

                OnPropertyChanged(NameOf(EditNamingSchemesCommand))
                OnPropertyChanged(NameOf(RemoveNamingSchemeCommand))
                OnPropertyChanged(NameOf(EditPathSchemesCommand))
                OnPropertyChanged(NameOf(RemovePathSchemeCommand))
                OnPropertyChanged(NameOf(Configuration))
            End Set
        End Property

        ''' <summary>
        ''' Leaves Configuration Nothing, so it has to be assigned before any command runs.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(model As JobProcessorCopyFileToDisc)
            Configuration = model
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
            ' ShowDialog blocks until the window closes, and its result is not checked. The window
            ' works on the NamingSchemes collection handed to it, and nothing else is read back
            ' here.
            Dim control As New NamingSchemeConfigurationWindow()
            control.NamingSchemeConfigurationControl.ViewModel.NamingSchemes = Configuration.NamingSchemes
            control.ShowDialog()
        End Sub

        ''' <summary>
        ''' Remove the selected naming scheme from the configuration
        ''' </summary>
        Public ReadOnly Property RemoveNamingSchemeCommand As RelayCommand = New RelayCommand(AddressOf RemoveNamingScheme)

        ''' <summary>
        ''' Command Method for RemoveNamingSchemeCommand
        ''' </summary>
        Private Sub RemoveNamingScheme()
            ' Clears only the selected scheme. The NamingSchemes collection itself is left as it
            ' is.
            If Configuration IsNot Nothing Then
                Configuration.NamingScheme = Nothing
            End If
        End Sub
#End Region

#Region "PathSchemes"

        ''' <summary>
        ''' Edits the selected path scheme
        ''' </summary>

        Public ReadOnly Property EditPathSchemesCommand As RelayCommand = New RelayCommand(AddressOf EditPathSchemes)

        ''' <summary>
        ''' Command Method for EditPathSchemesCommand
        ''' </summary>
        Private Sub EditPathSchemes()
            Dim control As New PathSchemeConfigurationWindow()
            control.PathSchemeConfigurationControl.ViewModel.PathSchemes = Configuration.PathSchemes
            control.ShowDialog()
        End Sub

        ''' <summary>
        ''' Remove the selected path scheme from the configuration
        ''' </summary>
        Public ReadOnly Property RemovePathSchemeCommand As RelayCommand = New RelayCommand(AddressOf RemovePathScheme)

        ''' <summary>
        ''' Command Method for RemovePathSchemeCommand
        ''' </summary>
        Private Sub RemovePathScheme()
            ' Clears only the selected scheme. The PathSchemes collection is left as it is.
            If Configuration IsNot Nothing Then
                Configuration.PathScheme = Nothing
            End If
        End Sub
#End Region

        ''' <summary>
        ''' Raises the PropertyChanged event for the passed property
        ''' </summary>
        Protected Sub OnPropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

    End Class
End Namespace
