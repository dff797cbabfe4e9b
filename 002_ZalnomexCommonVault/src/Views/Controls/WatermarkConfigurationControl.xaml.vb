' Creates the watermark configuration view model with a reference to this control and sets it as
' the data context.
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Public Class WatermarkConfigurationControl

    Public Property ViewModel() As WatermarkConfigurationControlViewModel

    Public Sub New()

        Me.InitializeComponent()

        Me.ViewModel = New WatermarkConfigurationControlViewModel(Me)
        Me.DataContext = Me.ViewModel

    End Sub

End Class
End Namespace
