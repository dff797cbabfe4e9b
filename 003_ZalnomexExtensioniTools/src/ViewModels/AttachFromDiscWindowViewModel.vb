Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Extension.iTools.Views.Windows

Namespace ViewModels
    ''' <summary>
    ''' The "add/attach from disc" dialog: the files to add with their new names, how they are
    ''' named (by hand, by prefix/suffix/find-replace with optional counters, or by numbering
    ''' scheme), the target folder and the category the added files get.
    ''' </summary>
    Public Class AttachFromDiscWindowViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Properties"
        Public Property MainWindow As AttachFromDiscWindow

        ''' <summary>
        ''' Stays Cancel unless OK is clicked.
        ''' </summary>
        Public Property DialogResult As DialogResult = DialogResult.Cancel

        Public Property DiscToVaultFileNamers As New ObservableCollection(Of DiscToVaultFileNamerViewModel)

        ''' <summary>
        ''' True: each file takes its NewFilename. False: each file gets a number of the selected
        ''' numbering scheme.
        ''' </summary>
        Public Property ManualNaming As Boolean = True

        Public Property AddFilePrefixText As String = String.Empty
        Public Property AddFilePrefixAutoNumberCheckboxIsChecked As Boolean
        Public Property AddFileSuffixText As String = String.Empty
        Public Property AddFileSuffixAutoNumberCheckboxIsChecked As Boolean
        Public Property AddFileFindText As String = String.Empty
        Public Property AddFileReplaceText As String = String.Empty

        Public Property DeleteOriginalFileIsChecked As Boolean
#End Region

#Region "Constructor"
        ''' <summary>
        ''' The folder picker starts with the folders under the vault root, the category list with
        ''' the file categories.
        ''' </summary>
        Public Sub New(mainWindow As AttachFromDiscWindow)
            Me.MainWindow = mainWindow

            Dim connection = VaultService.Instance.Connection
            Dim startFolderPaths = connection.WebServiceManager.DocumentService.GetFoldersByParentId(connection.FolderManager.RootFolder.Id, False).Select(Function(x) x.FullName).ToArray()
            Me.MainWindow.SelectFolderControl.ViewModel.StartFolderPaths = startFolderPaths
            Me.MainWindow.SelectFolderControl.ViewModel.AddStartFolders(startFolderPaths)

            Me.MainWindow.CategoryCombobox.ViewModel.LoadCategories("FILE")
            Me.MainWindow.AttachFromDiscNumberingSchemeCombobox.IsEnabled = Not ManualNaming
        End Sub
#End Region

#Region "Methods"
        ''' <summary>
        ''' Handles this view model's own changes: the numbering scheme is offered only when the
        ''' files are not named by hand.
        ''' </summary>
        Public Sub SelectControlPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            If e.PropertyName = NameOf(ManualNaming) Then
                MainWindow.AttachFromDiscNumberingSchemeCombobox.IsEnabled = Not ManualNaming
            End If
        End Sub

        ''' <summary>
        ''' Gives the added file the selected category and returns the updated file. With no
        ''' category or the "&lt;Default&gt;" entry (id -1) selected, the file keeps the category
        ''' the vault gave it and is returned as passed.
        ''' </summary>
        Public Function CommitVaultCategory(file As FileIteration) As FileIteration
            Dim category = MainWindow.CategoryCombobox.ViewModel.SelectedCategory
            If category Is Nothing OrElse category.AcwCategory.Id = -1 Then Return file

            Dim updated = VaultService.Instance.UpdateCategory(New IEntity() {file}, category.AcwCategory)
            Return If(updated.OfType(Of FileIteration).FirstOrDefault(), file)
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
