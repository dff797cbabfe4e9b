' Uses-filter configuration names for file, folder and item, each equal to its member name.
Namespace Constants
    Public Class UsesFilterConfigurationNames
        Public Const UsesFilterFile As String = "UsesFilterFile"
        Public Const UsesFilterFolder As String = "UsesFilterFolder"
        Public Const UsesFilterItem As String = "UsesFilterItem"
    End Class

End Namespace
