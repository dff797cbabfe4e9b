' Binds an export-base view model to the control; the model constructor loads a
' JobProcessorExportBase and passes its copy properties and category to the view models of two
' nested controls.
Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Common.Vault.Models
Imports System.Windows.Controls

Namespace Views.Controls
Partial Public Class JobProcessorExportBaseConfigurationControl

#Region "Public Properties"

    Public ViewModel As JobProcessorExportBaseConfigurationControlViewModel

#End Region

#Region "Construcor"

    Public Sub New()
        InitializeComponent()
        ViewModel = New JobProcessorExportBaseConfigurationControlViewModel(Me)

        'Setup Datacontext
        DataContext = ViewModel
    End Sub

    Sub New(model As JobProcessorExportBase)
        ' This must run first because InitializeComponent creates CopyPropertiesControl and
        ' CategoryCombobox, which the lines below use; a Nothing model throws at
        ' model.CopyProperties.
        Me.New()

        'Setup Values
        ViewModel.Configuration = model
        CopyPropertiesControl.ViewModel.CopyProperties = model.CopyProperties
        CategoryCombobox.ViewModel.SelectedCategoryName = model.Category
    End Sub

#End Region


End Class
End Namespace
