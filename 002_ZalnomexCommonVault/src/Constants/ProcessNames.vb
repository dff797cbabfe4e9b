Namespace Constants
    Public Class ProcessNames

        Public Const VaultExplorer As String = "Connectivity.VaultPro"
        ''' <summary>
        ''' Customizable Host
        ''' </summary>
        Public Const VaultJobProcessor As String = "JobProcessor"
        ''' <summary>
        ''' Delegated process run under user
        ''' </summary>
        Public Const VaultJobProcessorDelegate As String = "Connectivity.JobProcessor.Delegate.Host"
        ''' <summary>
        ''' This is the only entry with an .exe suffix. The others are bare names, so comparisons
        ''' cannot assume one form.
        ''' </summary>
        Public Const VaultJobProcessorInventorServer As String = "VaultInventorServer.exe"

    End Class
End Namespace
