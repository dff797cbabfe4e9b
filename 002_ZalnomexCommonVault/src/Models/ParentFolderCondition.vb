' Holds a set of condition lists plus a setting for whether all or any of them must hold; it
' starts with an empty collection and with All.
Imports Zalnomex.Common.Enums
Imports System.Collections.ObjectModel

Namespace Models
Public Class ParentFolderCondition
    Public Sub New()
        ConditionLists = New ObservableCollection(Of ConditionList)
        FolderValidation = AllOrAny.All
    End Sub

    Public Property ConditionLists As ObservableCollection(Of ConditionList)
    Public Property FolderValidation As AllOrAny
End Class
End Namespace
