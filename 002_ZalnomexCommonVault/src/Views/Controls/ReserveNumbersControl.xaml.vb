Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Public Class ReserveNumbersControl

    ''' <summary>
    ''' Assigned in the constructor, and the view model gets this control as its argument.
    ''' </summary>
    Public Property ViewModel As ReserveNumbersControlViewModel

    Public Sub New()

        Me.InitializeComponent()

        ' Created after InitializeComponent, so NumberingSchemeControl already exists.
        Me.ViewModel = New ReserveNumbersControlViewModel(Me)
        ' Makes the view model the binding source for this control and its children.
        Me.DataContext = Me.ViewModel

    End Sub

End Class
End Namespace
