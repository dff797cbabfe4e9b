' User group configuration that holds member user ids and a check flag for the UI; the flag is
' left out of JSON.
Imports System.Collections.ObjectModel
Imports Newtonsoft.Json

Namespace Models
Public Class UserGroupBase
    Inherits Common.Models.ConfigurationBase

#Region "Properties"
    <JsonIgnore()>
    Public Property IsChecked As Boolean

    Public Property UserMemberIds As ObservableCollection(Of String) = New ObservableCollection(Of String)
#End Region

#Region "Constructors"
    Public Sub New()
    End Sub

    Public Sub New(name As String, displayName As String)
        MyBase.New(name)
        Me.DisplayName = displayName
    End Sub

    Public Sub New(displayName As String)
        MyBase.New("UserGroupBase")
        Me.DisplayName = displayName
    End Sub
#End Region


    Public Function Clone() As UserGroupBase
        ' Copies only the name, display name, description, id and active flag. The clone gets a
        ' new empty member list, and IsChecked is False.
        Dim clonedUserGroup As New UserGroupBase(Me.Name, Me.DisplayName) With {.Description = Me.Description, .Id = Me.Id, .IsActive = Me.IsActive}

        Return clonedUserGroup
    End Function
End Class
End Namespace
