' Holds an observable list of item/file property mappings alongside a list of condition lists.
Imports System.Collections.ObjectModel
Namespace Models
Public Class ItemFileSyncronizationConfiguration
    Property ItemFileSyncronizations As New ObservableCollection(Of ItemFileSyncronization)
    Property ConditionLists As New ObservableCollection(Of ConditionList)
End Class
End Namespace
