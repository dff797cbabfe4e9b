' Code-behind for a dialog that creates a folder beneath the given Vault folder, passing the
' window and that parent folder to its view model.
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Windows

    Public Class NewFolderWindow

        Public Property ViewModel As NewFolderWindowViewModel

        Public Sub New(ByVal parentFolder As Folder)
            InitializeComponent()
            ViewModel = New NewFolderWindowViewModel(Me, parentFolder)
            Me.DataContext = ViewModel

            ' Keyboard focus goes to the name field of the embedded folder control.
            NewFolderControl.NewFolderNameTextBox.Focus()

        End Sub

    End Class

End Namespace
