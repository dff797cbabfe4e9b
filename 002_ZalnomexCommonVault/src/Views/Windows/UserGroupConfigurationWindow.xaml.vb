Imports Zalnomex.Common.FileAssociations
Imports Zalnomex.Common.Interfaces
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Views.Controls
Imports System
Imports System.ComponentModel
Imports System.Windows

Namespace Views.Windows
Public Class UserGroupConfigurationWindow

    Public Property ViewModel As UserGroupConfigurationWindowViewModel
    
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie alle Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        ViewModel = New UserGroupConfigurationWindowViewModel(Me)
        ' The window title comes from UserGroupConfigurationControl.Title by element name, so it
        ' does not depend on this DataContext.
        Me.DataContext = ViewModel

    End Sub

End Class
End Namespace
