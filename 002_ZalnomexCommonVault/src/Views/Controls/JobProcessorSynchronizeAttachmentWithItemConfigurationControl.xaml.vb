' Code-behind that binds a new view model as DataContext and can assign an existing
' JobProcessorSynchronizeAttachmentWithItem to it as Configuration.
Imports System.Windows.Controls
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Public Class JobProcessorSynchronizeAttachmentWithItemConfigurationControl

    ''' <summary>
    ''' A public field rather than a property; XAML bindings reach the view model through
    ''' DataContext, not through this member.
    ''' </summary>
    Public ViewModel As JobProcessorSynchronizeAttachmentWithItemConfigurationControlViewModel

    Public Sub New()
        Me.InitializeComponent()
        Me.ViewModel = New JobProcessorSynchronizeAttachmentWithItemConfigurationControlViewModel()
        Me.DataContext = Me.ViewModel
    End Sub

    Public Sub New(model As JobProcessorSynchronizeAttachmentWithItem)
        Me.New()
        Me.ViewModel.Configuration = model
    End Sub

End Class
End Namespace
