Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Public Class QuickProjectMainConfigurationControl

    ''' <summary>
    ''' Set once by the constructor to a view model that receives this control itself.
    ''' </summary>
    Public Property ViewModel() As QuickProjectMainConfigurationControlViewModel

    Public Sub New()

        Me.InitializeComponent()

        ' Created after InitializeComponent, so the nested QuickProjectConfigurationControl
        ' already exists.
        Me.ViewModel = New QuickProjectMainConfigurationControlViewModel(Me)
        ' Bindings in this control's XAML resolve against the view model, and children inherit it
        ' unless they set their own.
        Me.DataContext = Me.ViewModel

    End Sub

End Class
End Namespace
