' Creates the work-folder manager view model, handing it this control, and binds the view to it.
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Public Class WorkfolderManagerControl

    Public ViewModel As WorkfolderManagerControlViewModel

    Public Sub New()

        Me.InitializeComponent()

        ViewModel = New WorkfolderManagerControlViewModel(Me)
        Me.DataContext = ViewModel

    End Sub

End Class
End Namespace
