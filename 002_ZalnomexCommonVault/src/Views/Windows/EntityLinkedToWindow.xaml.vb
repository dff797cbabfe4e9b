' Code-behind for a window that only builds its XAML-defined interface; no view model or data
' context is attached in code.
Namespace Views.Windows

    '''-----------------------------------------------------------------------------
    ''' <example> 
    ''' Dim window As New Zalnomex.Common.Vault.Views.Windows.EntityLinkedToWindow
    ''' window.Show()
    ''' </example>
    '''-----------------------------------------------------------------------------
    Public Class EntityLinkedToWindow

        Public Sub New()

            InitializeComponent()

        End Sub

    End Class

End Namespace
