Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls

    ''' <summary>
    ''' Interaction logic for JobProcessorExportInventorStlConfigurationControl.xaml
    ''' </summary>
    Public Class JobProcessorExportInventorStlConfigurationControl

#Region "Properties Control"

        Public Property ViewModel As JobProcessorExportInventorStlConfigurationControlViewModel

#End Region

#Region "Constructors"

        Public Sub New()

            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            Me.ViewModel = New JobProcessorExportInventorStlConfigurationControlViewModel

            Me.DataContext = Me.ViewModel

        End Sub

        ''' <summary>
        ''' Chains to the default constructor, so the DataContext is already set when the model is
        ''' assigned.
        ''' </summary>
        Public Sub New(model As JobProcessorExportInventorStl)
            Me.New
            ' Bindings refresh only if the view model raises change notification.
            Me.ViewModel.Configuration = model
        End Sub

#End Region

    End Class

End Namespace
