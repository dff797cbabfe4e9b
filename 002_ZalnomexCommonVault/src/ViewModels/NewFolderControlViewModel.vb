' Lets a new-folder control create a child of a given parent folder in Vault, or reuse a folder
' that already exists at that path. Initialize must run first: it stores the parent folder and the
' owning control, and it fills the control's category list with folder categories. CreateNewFolder
' then builds the target path from the parent and the trimmed name and looks it up through the
' document service. It stores either the found folder or a newly created one in NewFolder.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Interfaces
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
Public Class NewFolderControlViewModel
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Property NewFolderName As String

    Public Property NewFolderIsLibrary As Boolean

    Public Property NewFolderIsLibraryCheckboxEnabled As Boolean


    Public ReadOnly Property NewFolderIsLibraryCheckboxVisible As Boolean
        Get
            ' Reading this getter has a side effect: under a library folder or the vault root, the
            ' library flag is forced to True.
            Dim flag = Me.ParentFolder.IsLibraryFolder OrElse Me.ParentFolder.IsVaultRoot
            If flag Then Me.NewFolderIsLibrary = True
            Return flag
        End Get

    End Property

    Public Property NewFolder As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.Folder

    Public Property ParentFolder As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.Folder

    Public Property MainControl As NewFolderControl


    Public Sub Initialize(mainControl As NewFolderControl, parentFolder As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.Folder)
        Me.ParentFolder = parentFolder
        Me.MainControl = mainControl
        Me.MainControl.CategoryCombobox.ViewModel.LoadCategories("FLDR")
    End Sub

    Public Sub CreateNewFolder()
        Dim service = VaultService.Instance
        ' Only the name is trimmed, so a parent "$/Projects" and a name " Alpha " give
        ' "$/Projects/Alpha".
        Dim newFolderPath = $"{Me.ParentFolder.FullName}/{Me.NewFolderName.Trim}"
        Dim baseFolder = service.Connection.WebServiceManager.DocumentService.FindFoldersByPaths(newFolderPath.ToSingleArray).FirstOrDefault
        ' A returned folder with Id -1 counts as not found, and only in that case is a folder
        ' created with the selected category.
        If baseFolder.Id <> -1L Then
            Me.NewFolder = baseFolder.ToFolder
        Else
            Me.NewFolder = service.Connection.FolderManager.CreateFolder(Me.ParentFolder, Me.NewFolderName.Trim, Me.NewFolderIsLibrary, MainControl.CategoryCombobox.ViewModel.SelectedCategory.VaultCategory)
        End If
    End Sub

End Class
End Namespace
