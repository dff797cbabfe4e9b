Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls

    ''' <summary>
    ''' Interaction logic for iToolsExtensionConfigurationControl.xaml
    ''' </summary>
    Public Class iToolsExtensionConfigurationControl

#Region "Properties Control"

        Public Property ViewModel As iToolsExtensionConfigurationControlViewModel

#End Region

#Region "Constructors"

        ''' <summary>
        ''' The view model gets this control and is created after InitializeComponent, so the
        ''' control's elements exist by then.
        ''' </summary>
        Public Sub New()

            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            Me.ViewModel = New iToolsExtensionConfigurationControlViewModel(Me)

            Me.DataContext = Me.ViewModel

        End Sub

#End Region

    End Class

End Namespace
