' Code-behind for a dialog that only builds its XAML interface; no view model or data context is
' set in code.
Imports Zalnomex.Common.Vault.Views.Controls

Namespace Views.Windows

    '''-----------------------------------------------------------------------------
    ''' <example> 
    ''' Dim window As New Zalnomex.Common.Vault.Views.Windows.NamingSchemeConfigurationWindow
    ''' window.ShowDialog()
    ''' </example> 
    '''-----------------------------------------------------------------------------
    Public Class NamingSchemeConfigurationWindow

        ''' <summary>
        ''' Everything the window shows comes from its XAML.
        ''' </summary>
        Public Sub New()

            InitializeComponent()

        End Sub

    End Class

End Namespace
