Imports System.ComponentModel
Imports System.Windows.Controls
Imports System.Windows
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities

Namespace Views.Controls
Partial Public Class NewFolderControl
    Public Property ViewModel As ViewModels.NewFolderControlViewModel
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ViewModel = New ViewModels.NewFolderControlViewModel()
        DataContext = ViewModel

    End Sub

    ''' <summary>
    ''' Must be called before use: the constructor gives the view model neither this control nor the
    ''' parent folder.
    ''' </summary>
    Public Sub Initialize(ByVal parentFolder As Folder)
        ViewModel.Initialize(Me, parentFolder)
    End Sub
End Class
End Namespace
