' Binds this user control to a view model that is given the control itself. When the control
' unloads, it saves the view state of whichever of the view model's two vault browsers exist.
Imports System.Windows.Controls
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Partial Public Class ManageAttachmentsFileControl
    Inherits UserControl

    Public Property ViewModel As ManageAttachmentsFileControlViewModel

    Public Sub New()
        InitializeComponent()
        Me.ViewModel = New ManageAttachmentsFileControlViewModel(Me)
        Me.DataContext = Me.ViewModel

        ' Each browser is checked for Nothing on its own, so a missing main browser does not stop
        ' the attachments browser from saving, and the reverse.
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
