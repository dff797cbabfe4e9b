Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls

    ''' <summary>
    ''' Interaction logic for JobProcessorExportWordExcelVisioPowerpointPdfBaseConfigurationControl.xaml
    ''' </summary>
    Public Class JobProcessorExportWordExcelVisioPowerpointPdfBaseConfigurationControl

#Region "Properties Control"

        Public Property ViewModel As JobProcessorExportWordExcelVisioPowerpointPdfBaseConfigurationControlViewModel

#End Region

#Region "Constructors"

        Public Sub New()

            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            Me.ViewModel = New JobProcessorExportWordExcelVisioPowerpointPdfBaseConfigurationControlViewModel

            Me.DataContext = Me.ViewModel

        End Sub

        ''' <summary>
        ''' Chains to the default constructor, so InitializeComponent and the DataContext assignment
        ''' both run before Configuration is set.
        ''' </summary>
        Public Sub New(model As JobProcessorExportWordExcelVisioPowerpointPdfBase)
            Me.New
            ' Bindings refresh only if the view model raises change notification.
            Me.ViewModel.Configuration = model
        End Sub

#End Region

    End Class

End Namespace
