Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Vault.Models.Controls
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Common.Vault.Views.Controls
Imports System.Windows

Namespace Views.Windows
Public Class SearchWindow

    ''' <summary>
    ''' SearchControl is created by InitializeComponent, so Initialize must run after it, with this
    ''' window as host.
    ''' </summary>
    Public Sub New(ByVal vaultBrowser As VaultBrowserControl, ByVal config As SearchControlConfiguration)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie alle Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        SearchControl.Initialize(Me, vaultBrowser, config)

        ProcessService.SetCurrentProcessAsWindowOwner(Me)

    End Sub

End Class
End Namespace
