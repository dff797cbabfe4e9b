' Holds the search control settings: its id, a root folder defaulting to "$/", recent basic
' searches, saved advanced searches, the supported entity types and the condition validators.
Imports Zalnomex.Common.Vault.Models.Controls.ComboBoxItems

Namespace Models.Controls
    Public Class SearchControlConfiguration
        Public Property Id As String = "Search"
        Public Property RootFolder As String = "$/"
        Public Property RecentBasicSearches As New List(Of String)
        Public Property SavedAdvancedSearches As New List(Of SearchConditionList)
        Public Property SupportedSearchEntities As New List(Of EntityType)
        Public Property SearchConditionValidators As New List(Of Common.Utils.SearchConditionValidator)
    End Class
End Namespace
