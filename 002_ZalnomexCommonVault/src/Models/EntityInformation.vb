' Carries one entity with its property values, as web-service property instances and as a
' name-keyed dictionary, plus its name parts.
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities

Namespace Models
Public Class EntityInformation
    Public Property Entity As IEntity
    Public Property PropertyValues As IEnumerable(Of PropInst)
    Public Property PropertyValuesDictionary As Dictionary(Of String, Object)
    Public Property VaultFullName As String
    Public Property Name As String
    Public Property Extension As String

    Public Sub New()
        ' Only the dictionary is created, so callers can add to it at once; PropertyValues stays
        ' Nothing until assigned.
        PropertyValuesDictionary = New Dictionary(Of String, Object)
    End Sub
End Class
End Namespace
