' Configuration entry with a display name and two string collections of group ids, both created
' empty. The base always gets the fixed name VaultExplorerHiddenCommandBase, whatever display name
' is given.
Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Models

Namespace Models
Public Class VaultExplorerHiddenCommandBase
    Inherits ConfigurationBase

    Public Property EnabledComputerGroupIds As ObservableCollection(Of String) = New ObservableCollection(Of String)
    Public Property EnabledUserGroupIds As ObservableCollection(Of String) = New ObservableCollection(Of String)

    Sub New(displayName As String)
        MyBase.New("VaultExplorerHiddenCommandBase")
        Me.DisplayName = displayName
    End Sub
End Class
End Namespace
