' Menu container that also keeps a collection of filter objects, created empty on the first read
' if none was set. Assigning a non-null collection stores whatever
' ConfigurationService.ToCommonConfigurations returns for it instead of the value passed in, and
' each accepted assignment raises a change notification.
Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Vault.Services

Namespace Models
Public Class UsesFilterMenuContainer
    Inherits MenuContainer

    Private Property _usesFilters As ObservableCollection(Of Object)
    Public Property UsesFilters As ObservableCollection(Of Object)
        Get
            If _usesFilters Is Nothing Then
                _usesFilters = New ObservableCollection(Of Object)
            End If
            UsesFilters = _usesFilters
            Return UsesFilters
        End Get
        Set(value As ObservableCollection(Of Object))
            If Equals(UsesFilters, value) Then Return
            _usesFilters = value
            If _usesFilters IsNot Nothing Then
                _usesFilters = ConfigurationService.ToCommonConfigurations(_usesFilters)
            End If
            OnPropertyChanged()
        End Set
    End Property

    Sub New(name As String)
        MyBase.New(name)
    End Sub


End Class
End Namespace
