' Menu container that keeps quick-new entries in an untyped collection. The collection is created
' on first read and is passed through ConfigurationService whenever it is replaced.
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports System.Collections.ObjectModel

Namespace Models
Public Class QuickNewMenuContainer
    Inherits MenuContainer

    Public Sub New(name As String)
        MyBase.New(name)
    End Sub

    ''' <summary>
    ''' Because this property is Public, assigning it directly skips both the conversion and the
    ''' OnPropertyChanged call that the QuickNews setter makes.
    ''' </summary>
    Public Property _quickNews As ObservableCollection(Of Object)

    Public Property QuickNews As ObservableCollection(Of Object)
        Get
            If _quickNews Is Nothing Then
                _quickNews = New ObservableCollection(Of Object)()
            End If
            Return _quickNews
        End Get
        Set(value As ObservableCollection(Of Object))
            ' Reads through the getter, so if no collection exists yet, an empty one is created
            ' before the reference comparison.
            If Object.Equals(QuickNews, value) Then Return
            _quickNews = value
            If _quickNews IsNot Nothing Then
                _quickNews = ConfigurationService.ToCommonConfigurations(_quickNews)
            End If
            OnPropertyChanged()
        End Set
    End Property

End Class
End Namespace
