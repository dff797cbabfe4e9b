' Models a named path scheme as an ordered collection of item objects. Replacing the collection
' passes it through ConfigurationService and stores the result. Cloning copies the display name
' and then clones the items one by one.
Imports System.Collections.ObjectModel
Imports Newtonsoft.Json
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Vault.Services

Namespace Models
Public Class PathSchemeBase
    Inherits ConfigurationBase

    Public Sub New(displayName As String)
        MyBase.New("PathSchemeBase")
        Me.DisplayName = displayName
    End Sub

    <JsonConverter(GetType(ConfigurationConverter))>
    Private Property _schemeItems As ObservableCollection(Of Object)

    Public Property SchemeItems As ObservableCollection(Of Object)
        Get
            ' Because the collection is created here on first read, the getter never returns
            ' Nothing, even after the setter has stored Nothing.
            If _schemeItems Is Nothing Then
                _schemeItems = New ObservableCollection(Of Object)()
            End If
            Return _schemeItems
        End Get
        Set(value As ObservableCollection(Of Object))
            ' The comparison reads through the getter and uses reference equality. Assigning the
            ' same instance returns with no conversion and no notification, while a different
            ' instance holding the same items still counts as a change.
            If Object.Equals(SchemeItems, value) Then Return
            _schemeItems = value
            If _schemeItems IsNot Nothing Then
                _schemeItems = ConfigurationService.ToCommonConfigurations(_schemeItems)
            End If
            OnPropertyChanged()
        End Set
    End Property

    Public Function Clone() As PathSchemeBase
        Dim clonedSchemeModel As New PathSchemeBase(Me.DisplayName)
        ' Each item is cloned by a late-bound call, so every item must expose a Clone method at
        ' run time or this loop throws.
        For Each oItem As Object In SchemeItems
            clonedSchemeModel.SchemeItems.Add(oItem.clone())
        Next
        Return clonedSchemeModel
    End Function

End Class
End Namespace
