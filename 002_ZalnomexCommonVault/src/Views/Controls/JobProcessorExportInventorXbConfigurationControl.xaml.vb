' Code-behind that builds the control's XAML, binds a new view model as its DataContext and,
' through the second constructor, loads a given configuration model into that view model.
Option Explicit On
Option Infer Off

Imports System.Windows.Controls

Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls

''' <summary>
''' Interaction logic for JobProcessorExportInventorXbConfigurationControl.xaml
''' </summary>
Partial Public Class JobProcessorExportInventorXbConfigurationControl
    Inherits System.Windows.Controls.UserControl

    Public Property ViewModel As JobProcessorExportInventorXbConfigurationControlViewModel

    Public Sub New()
        InitializeComponent()

        ViewModel = New JobProcessorExportInventorXbConfigurationControlViewModel
        Me.DataContext = ViewModel
    End Sub

    Public Sub New(model As Models.JobProcessorExportInventorXb)
        ' Chaining to the parameterless constructor first ensures ViewModel exists before
        ' Configuration is set below.
        Me.New()
        ViewModel.Configuration = model
    End Sub
End Class
End Namespace
