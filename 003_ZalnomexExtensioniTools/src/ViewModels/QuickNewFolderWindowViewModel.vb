Imports System.ComponentModel
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Extension.iTools.Services
Imports Zalnomex.Extension.iTools.Views.Windows

Namespace ViewModels
    ''' <summary>
    ''' "New folder": a vault folder under the selected folder, named by the chosen numbering
    ''' scheme (or a name the user enters), with the chosen category.
    ''' </summary>
    Public Class QuickNewFolderWindowViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Properties"
        Public Property MainWindow As QuickNewFolderWindow

        ''' <summary>
        ''' Stays Cancel unless OK is clicked.
        ''' </summary>
        Public Property DialogResult As DialogResult = DialogResult.Cancel

        ''' <summary>
        ''' The full path of the folder the new folder goes under.
        ''' </summary>
        Public Property Status As String

        ''' <summary>
        ''' After the folder is created its data card opens for editing.
        ''' </summary>
        Public Property EditProperties As Boolean
#End Region

#Region "Constructor"
        Public Sub New(mainWindow As QuickNewFolderWindow)
            Me.MainWindow = mainWindow
        End Sub
#End Region

#Region "Methods"
        ''' <summary>
        ''' Creates the folder under selectedFolder and returns it, or Nothing when the user
        ''' cancels the name prompt. The new folder is a library folder when its parent is one.
        ''' Throws when the parent already has a folder of that name or no category is selected.
        ''' </summary>
        Public Function CreateFolder(selectedFolder As IEntity) As Folder
            Dim parentFolder = selectedFolder.ToFolder()

            ' The scheme id decides the number; the generator is the one the file schemes use.
            Dim folderName = MainWindow.QuickNewFolderNumberingSchemeCombobox.NumberingSchemeCombobox.ViewModel.GenerateNumber("FILE")
            If String.IsNullOrWhiteSpace(folderName) Then Return Nothing
            folderName = folderName.Trim()

            Dim category = MainWindow.QuickNewFolderCategoryCombobox.CategoryCombobox.ViewModel.SelectedCategory
            If category Is Nothing Then Throw New Exception("No category selected")

            Dim connection = VaultService.Instance.Connection
            If connection.FolderManager.GetChildFolders(parentFolder, False, False).Any(Function(f) f.Name = folderName) Then
                Throw New Exception($"Folder exist: {parentFolder.FullName}/{folderName}")
            End If

            Dim newFolder = New Folder(connection, connection.WebServiceManager.DocumentServiceExtensions.AddFolderWithCategory(folderName, parentFolder.Id, parentFolder.IsLibraryFolder, category.AcwCategory.Id))

            If EditProperties Then
                DataCardService.CreateDataCardWindow(newFolder, Nothing).ShowDialog()
            End If

            Return newFolder
        End Function
#End Region

#Region "Commands"
        Private _okCommand As RelayCommand
        Public ReadOnly Property OkCommand As RelayCommand
            Get
                Return If(_okCommand, ProcessService.AssignCommand(_okCommand, New RelayCommand(AddressOf OkClick)))
            End Get
        End Property

        Private Sub OkClick(x As Object)
            DialogResult = DialogResult.OK
            MainWindow.Close()
        End Sub

        Private _cancelCommand As RelayCommand
        Public ReadOnly Property CancelCommand As RelayCommand
            Get
                Return If(_cancelCommand, ProcessService.AssignCommand(_cancelCommand, New RelayCommand(AddressOf CancelClick)))
            End Get
        End Property

        Private Sub CancelClick(x As Object)
            DialogResult = DialogResult.Cancel
            MainWindow.Close()
        End Sub
#End Region

    End Class
End Namespace
