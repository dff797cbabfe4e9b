Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls

    ''' <summary>
    ''' Interaction logic for iToolsExtensionBaseConfigurationControl.xaml
    ''' </summary>
    Public Class iToolsExtensionBaseConfigurationControl

#Region "Properties Control"

        Public Property ViewModel As iToolsExtensionBaseConfigurationControlViewModel

#End Region

#Region "Constructors"

        Public Sub New()

            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            Me.ViewModel = New iToolsExtensionBaseConfigurationControlViewModel

            Me.DataContext = Me.ViewModel

        End Sub

        ''' <summary>
        ''' Chains to the default constructor, so the DataContext is already set when Configuration
        ''' arrives.
        ''' </summary>
        Public Sub New(model As iToolsExtensionBase)
            Me.New
            ' Bindings pick this up only if the view model raises change notification.
            Me.ViewModel.Configuration = model
        End Sub

#End Region

    End Class

End Namespace
