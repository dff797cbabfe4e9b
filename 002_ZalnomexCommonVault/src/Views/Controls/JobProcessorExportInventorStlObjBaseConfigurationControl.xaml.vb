Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls

    ''' <summary>
    ''' Interaction logic for JobProcessorExportInventorStlObjBaseConfigurationControl.xaml
    ''' </summary>
    Public Class JobProcessorExportInventorStlObjBaseConfigurationControl

#Region "Properties Control"

        Public Property ViewModel As JobProcessorExportInventorStlObjBaseConfigurationControlViewModel

#End Region

#Region "Constructors"

        Public Sub New()

            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            Me.ViewModel = New JobProcessorExportInventorStlObjBaseConfigurationControlViewModel

            Me.DataContext = Me.ViewModel

        End Sub

        ''' <summary>
        ''' Chains to the default constructor, so the view model and DataContext exist before
        ''' Configuration is assigned.
        ''' </summary>
        Public Sub New(model As JobProcessorExportInventorStlObjBase)
            Me.New
            ' Bindings refresh only if the view model raises change notification.
            Me.ViewModel.Configuration = model
        End Sub

#End Region

    End Class

End Namespace
