Imports Zalnomex.Common.Vault.ViewModels
Namespace Views.Controls

    ''' <summary>
    ''' Interaction logic for FilePathConfigurationControl.xaml
    ''' </summary>
    Public Class FilePathConfigurationControl

#Region "Properties Control"

        Public Property ViewModel As FilePathConfigurationControlViewModel

#End Region

#Region "Constructors"

        Public Sub New()

            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            Me.ViewModel = New FilePathConfigurationControlViewModel

            ' This overrides the XAML DataContext binding, so Key and BrowseCommand resolve on
            ' this view model.
            Me.DataContext = Me.ViewModel

        End Sub

#End Region

    End Class

End Namespace
