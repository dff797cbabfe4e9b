' Backs the dialog for inserting a new part or assembly into an assembly document. The constructor
' lists the .ipt and .iam templates in a folder, fills the template combobox and sets up the BOM
' structure control. The virtual component checkbox then switches the other controls between two
' modes. Each of the OK, Cancel and Skip commands stores a DialogResult, and OK also copies the
' chosen options into the public result properties before closing, so the caller reads them once
' the window has closed.
Imports System.ComponentModel
Imports System.IO
Imports Inventor
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Inventor.Services
Imports Zalnomex.Common.Inventor.Views.Windows
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils

Namespace ViewModels
    Public Class InsertNewDocumentWindowViewModel
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' The sketch plane option starts enabled only when the parent assembly references at least
        ''' one file. An exception is thrown when the folder has no matching template.
        ''' </summary>
        Public Sub New(mainWindow As InsertNewDocumentWindow, parentDocument As AssemblyDocument, templatePath As String)
            Me.TemplatePath = templatePath
            Me.MainWindow = mainWindow
            Me.InventorInsertNewDocumentWindow = mainWindow
            Me.ParentDocument = parentDocument
            ConstrainSketchplaneCheckboxIsEnabled = parentDocument.ReferencedFiles.Count > 0
            InventorService.Instance.SetInventorAsWindowOwner(mainWindow)

            Dim files As New List(Of String)()
            For Each filePath In Directory.GetFiles(templatePath)
                ' Upper-casing the extension makes the match case-insensitive, so "part.ipt" and
                ' "Frame.IAM" are both accepted. Other extensions, such as .idw, are skipped.
                If {".IPT", ".IAM"}.Contains(IO.Path.GetExtension(filePath).ToUpper) Then _
                    files.Add(filePath)
            Next

            If Not files.Any Then _
                Throw New Exception("No templates found in: " & templatePath)

            mainWindow.TemplatesCombobox.ViewModel.AddFiles(files.ToArray)

            ' The final False matches the non-virtual mode that the
            ' VirtualComponentCheckboxIsChecked setter also uses when unchecked.
            mainWindow.SelectInventorBomstructureControl.Initialize(Nothing, Nothing, Nothing, 0, False)
        End Sub

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Properties"

#Region "Public Properties"
        Public Property TemplatePath As String

        Public Property TemplateFileName As String

        Public Property MainWindow As InsertNewDocumentWindow
        Public Property BomStructure As BOMStructureEnum
        Public Property VirtualComponent As Boolean
        Public Property ConstrainSketchPlane As Boolean
        Public Property ParentDocument As AssemblyDocument
        Public Property DialogResult As DialogResult
        Public Property InventorInsertNewDocumentWindow As InsertNewDocumentWindow
        Public Property TemplatesComboboxIsEnabled As Boolean

        Private Property _selectedTemplate As String
        ''' <summary>
        ''' Stores no value of its own and reads and writes the combobox view model's
        ''' SelectedFileName. The setter returns early when the value is unchanged.
        ''' </summary>
        Public Property SelectedTemplate As String
            Get
                Return MainWindow.TemplatesCombobox.ViewModel.SelectedFileName
            End Get
            Set(value As String)
                If String.Equals(SelectedTemplate, value) Then Return
                MainWindow.TemplatesCombobox.ViewModel.SelectedFileName = value
            End Set
        End Property

        Public Property ConstrainSketchplaneCheckboxIsEnabled As Boolean
        Public Property ConstrainSketchplaneCheckboxIsChecked As Boolean

#End Region
#Region "Private Properties"
        Private _virtualComponentCheckboxIsChecked As Boolean
#End Region
#End Region
#Region "Commands"

#Region "PublicCommands"
        ''' <summary>
        ''' Checking the box clears and reinitializes the BOM control in virtual mode. It also locks
        ''' the template and sketch plane options and unchecks the sketch plane box. Unchecking it
        ''' restores non-virtual mode, but the sketch plane box stays unchecked.
        ''' </summary>
        Public Property VirtualComponentCheckboxIsChecked As Boolean
            Get
                Return _virtualComponentCheckboxIsChecked
            End Get
            Set(value As Boolean)
                If _virtualComponentCheckboxIsChecked = value Then Return
                _virtualComponentCheckboxIsChecked = value
                If value Then
                    InventorInsertNewDocumentWindow.SelectInventorBomstructureControl.ViewModel.BomStructures.Clear()
                    InventorInsertNewDocumentWindow.SelectInventorBomstructureControl.Initialize(Nothing, Nothing, Nothing, 0, True)
                    ConstrainSketchplaneCheckboxIsEnabled = False
                    TemplatesComboboxIsEnabled = False
                    ConstrainSketchplaneCheckboxIsChecked = False
                Else
                    InventorInsertNewDocumentWindow.SelectInventorBomstructureControl.ViewModel.BomStructures.Clear()
                    InventorInsertNewDocumentWindow.SelectInventorBomstructureControl.Initialize(Nothing, Nothing, Nothing, 0, False)
                    ' This repeats the constructor's rule, so the option comes back only for
                    ' assemblies that reference files.
                    ConstrainSketchplaneCheckboxIsEnabled = ParentDocument.ReferencedFiles.Count > 0
                    TemplatesComboboxIsEnabled = True
                End If

            End Set
        End Property

#End Region

        Private _okCommand As RelayCommand
        Public ReadOnly Property OkCommand As RelayCommand
            Get
                ' On first access the If operator falls through to ProcessService.AssignCommand
                ' with a new RelayCommand wrapping OkCode. Afterwards the value in _okCommand is
                ' returned.
                Return If(_okCommand, ProcessService.AssignCommand(_okCommand, New RelayCommand(Sub() OkCode())))
            End Get
        End Property

        ''' <summary>
        ''' Every result property is filled before Close, so the caller finds them set once the
        ''' window closes.
        ''' </summary>
        Private Sub OkCode()
            VirtualComponent = VirtualComponentCheckboxIsChecked
            ConstrainSketchPlane = ConstrainSketchplaneCheckboxIsChecked
            BomStructure = InventorInsertNewDocumentWindow.SelectInventorBomstructureControl.ViewModel.SelectedBomStructureEnum
            ' For example, TemplatePath "C:\T" and SelectedTemplate "Box.ipt" give "C:\T\Box.ipt".
            ' If SelectedTemplate is a rooted path, Path.Combine returns it unchanged.
            TemplateFileName = IO.Path.Combine(TemplatePath, SelectedTemplate)
            DialogResult = DialogResult.Ok
            InventorInsertNewDocumentWindow.Close()
        End Sub

        Private _cancelCommand As RelayCommand
        Public ReadOnly Property CancelCommand As RelayCommand
            Get
                Return If(_cancelCommand, ProcessService.AssignCommand(_cancelCommand, New RelayCommand(Sub() CancelCode())))
            End Get
        End Property

        ''' <summary>
        ''' Only DialogResult is set, so the other result properties keep their earlier values.
        ''' </summary>
        Private Sub CancelCode()
            DialogResult = DialogResult.Cancel
            InventorInsertNewDocumentWindow.Close()
        End Sub

        Private _skipCommand As RelayCommand
        Public ReadOnly Property SkipCommand As RelayCommand
            Get
                Return If(_skipCommand, ProcessService.AssignCommand(_skipCommand, New RelayCommand(Sub() SkipCode())))
            End Get
        End Property

        ''' <summary>
        ''' Skip closes the window the same way as Cancel and differs only in the DialogResult it
        ''' reports.
        ''' </summary>
        Private Sub SkipCode()
            DialogResult = DialogResult.Skip
            InventorInsertNewDocumentWindow.Close()
        End Sub

#End Region

    End Class
End Namespace
