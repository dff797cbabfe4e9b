' Holds two strings; the base key's value repeats its own class name exactly.
Namespace Constants
    Public Class EntityPropertyDataGridRegistryKeys
        Public Const RegistrySubKey As String = "Gui"
        Public Const RegistryBaseKey As String = "EntityPropertyDataGridRegistryKeys"
    End Class
End Namespace
