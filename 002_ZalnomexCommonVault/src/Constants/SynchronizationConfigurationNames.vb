' Three synchronization configuration names for folder, file and status, each equal to its member
' name.
Namespace Constants
    Public Class SynchronizationConfigurationNames

        Public Const SynchronizationFolder As String = "SynchronizationFolder"
        Public Const SynchronizationFile As String = "SynchronizationFile"
        Public Const SynchronizationStatus As String = "SynchronizationStatus"

    End Class

End Namespace
