' Code-behind that builds the XAML, gives the control a new view model as DataContext and, in the
' overload, assigns a configuration model to it.
Option Explicit On
Option Infer Off

Imports System.Windows.Controls
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
''' <summary>
''' Interaction logic for JobProcessorInventorPrintConfigurationControl.xaml
''' </summary>
Partial Public Class JobProcessorInventorPrintConfigurationControl
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Without an access modifier this property is Public, the VB default for class members.
    ''' </summary>
    Property ViewModel As JobProcessorInventorPrintConfigurationControlViewModel

    Public Sub New()
        InitializeComponent()

        ViewModel = New JobProcessorInventorPrintConfigurationControlViewModel
        Me.DataContext = ViewModel
    End Sub

    Public Sub New(ByVal model As Models.JobProcessorInventorPrint)
        Me.New()
        ViewModel.Configuration = model
    End Sub
End Class
End Namespace
