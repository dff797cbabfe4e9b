' Binds this user control to a view model built with a reference back to the control. On unload,
' it persists the view state of the view model's two vault browsers when they are present.
Imports System.Windows.Controls
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Partial Public Class ManageAttachmentsItemControl
    Inherits UserControl

    Public Property ViewModel As ManageAttachmentsItemControlViewModel

    Public Sub New()
        InitializeComponent()
        Me.ViewModel = New ManageAttachmentsItemControlViewModel(Me)
        Me.DataContext = Me.ViewModel

        ' Unloaded can fire before either browser has been created, so both are tested separately.
        ' Calling SaveViewState on Nothing would throw.
        AddHandler Me.Unloaded, Sub()
                                    If Not Me.ViewModel.VaultBrowser Is Nothing Then
                                        Me.ViewModel.VaultBrowser.SaveViewState()
                                    End If
                                    If Not Me.ViewModel.VaultBrowserAttachments Is Nothing Then
                                        Me.ViewModel.VaultBrowserAttachments.SaveViewState()
                                    End If
                                End Sub
    End Sub

End Class
End Namespace
