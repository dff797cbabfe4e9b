Imports System.ComponentModel
Imports Autodesk.Connectivity.WebServices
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
    ''' "New file": a copy of the chosen template file is added to the chosen vault folder under a
    ''' number of the chosen numbering scheme (or a name the user enters), with the chosen
    ''' category.
    ''' </summary>
    Public Class QuickNewFileWindowViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Properties"
        Public Property MainWindow As QuickNewFileWindow

        ''' <summary>
        ''' Stays Cancel unless OK is clicked.
        ''' </summary>
        Public Property DialogResult As DialogResult = DialogResult.Cancel

        ''' <summary>
        ''' After the file is created its data card opens for editing.
        ''' </summary>
        Public Property EditProperties As Boolean

        ''' <summary>
        ''' When set, this property of the new file takes the generated number.
        ''' </summary>
        Public Property PartNumberPropertyDefinition As PropDef
#End Region

#Region "Constructor"
        Public Sub New(mainWindow As QuickNewFileWindow)
            Me.MainWindow = mainWindow
        End Sub
#End Region

#Region "Methods"
        ''' <summary>
        ''' Offers the latest files of the template folder as templates and the given folders as
        ''' start folders of the folder picker. Without a template folder no template is offered.
        ''' </summary>
        Public Sub Initialize(templateFolder As Autodesk.Connectivity.WebServices.Folder, initialFolders As IEnumerable(Of String))
            If templateFolder IsNot Nothing Then
                MainWindow.QuickNewFileTemplateCombobox.FileCombobox.ViewModel.AddFiles(templateFolder, False)
            End If
            MainWindow.SelectFolderControl.ViewModel.StartFolderPaths = initialFolders
            MainWindow.SelectFolderControl.ViewModel.AddStartFolders(initialFolders)
        End Sub

        ''' <summary>
        ''' Creates the file in the vault and returns it, or Nothing when the user cancels the name
        ''' prompt. The file is named "number + template extension", e.g. "DOC-0001.ipt".
        ''' </summary>
        Public Function CreateDocument() As IEntity
            Dim selectedTemplate = MainWindow.QuickNewFileTemplateCombobox.FileCombobox.ViewModel.SelectedEntity
            If selectedTemplate Is Nothing Then Throw New Exception("No template selected")
            Dim template = CType(selectedTemplate.Entity, IEntity).ToFileIteration()

            Dim targetFolder = MainWindow.SelectFolderControl.ViewModel.SelectedFolder
            If targetFolder Is Nothing Then Throw New Exception("No target folder selected")

            Dim number = MainWindow.QuickNewFileNumberingSchemeCombobox.NumberingSchemeCombobox.ViewModel.GenerateNumber("FILE")
            If String.IsNullOrWhiteSpace(number) Then Return Nothing

            Dim newFile As IEntity = VaultService.Instance.CopyFile(template, number & IO.Path.GetExtension(template.EntityName), targetFolder.FullName)

            ' The "<Default>" entry (id -1) keeps the category the vault gave the copy.
            Dim category = MainWindow.QuickNewFileCategoryCombobox.CategoryCombobox.ViewModel.SelectedCategory
            If category IsNot Nothing AndAlso category.AcwCategory.Id <> -1 Then
                newFile = If(VaultService.Instance.UpdateCategory(New IEntity() {newFile}, category.AcwCategory).FirstOrDefault(), newFile)
            End If

            If PartNumberPropertyDefinition IsNot Nothing Then
                Dim values As New Dictionary(Of PropDef, Object) From {{PartNumberPropertyDefinition, number}}
                newFile = Zalnomex.Common.Vault.Services.VaultExplorer.VaultService.Instance.SetPropertyValue(newFile, values).First()
            End If

            If EditProperties Then
                DataCardService.CreateDataCardWindow(newFile, Nothing).ShowDialog()
            End If

            Return newFile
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
