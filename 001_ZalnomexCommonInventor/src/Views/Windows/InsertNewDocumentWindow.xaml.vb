' Window that passes itself, the parent assembly and a template path to a view model, which
' becomes its data context.
Imports Inventor

Namespace Views.Windows
Partial Public Class InsertNewDocumentWindow
    Public ViewModel As ViewModels.InsertNewDocumentWindowViewModel

    Public Sub New(parentDocument As AssemblyDocument, templatePath As String)
        Me.InitializeComponent()
        Me.ViewModel = New ViewModels.InsertNewDocumentWindowViewModel(Me, parentDocument, templatePath)
        Me.DataContext = ViewModel
    End Sub
End Class
End Namespace
