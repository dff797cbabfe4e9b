Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls

    ''' <summary>
    ''' Interaction logic for JobProcessorExportAutocadElectricalProjectPdfConfigurationControl.xaml
    ''' </summary>
    Public Class JobProcessorExportAutocadElectricalProjectPdfConfigurationControl

#Region "Properties Control"

        Public Property ViewModel As JobProcessorExportAutocadElectricalProjectPdfConfigurationControlViewModel

#End Region

#Region "Constructors"

        Public Sub New()

            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            Me.ViewModel = New JobProcessorExportAutocadElectricalProjectPdfConfigurationControlViewModel(Me)

            Me.DataContext = Me.ViewModel

        End Sub

        ''' <summary>
        ''' Chains to the default constructor, which hands this control to a new view model and sets
        ''' the DataContext first.
        ''' </summary>
        Public Sub New(model As JobProcessorExportAutocadElectricalProjectPdf)
            Me.New
            ' Bindings refresh only if the view model raises change notification.
            Me.ViewModel.Configuration = model
        End Sub

#End Region

    End Class

End Namespace
