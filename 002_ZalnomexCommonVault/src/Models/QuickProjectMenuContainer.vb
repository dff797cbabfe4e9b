' Menu container with a change-notifying list of quick projects that is created on first read. Any
' list assigned to it passes through ConfigurationService.ToCommonConfigurations before it is
' stored and PropertyChanged is raised.
Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Vault.Services

Namespace Models
Public Class QuickProjectMenuContainer
    Inherits MenuContainer

    Private Property _quickProjects As ObservableCollection(Of Object)

    Public Property QuickProjects As ObservableCollection(Of Object)
        Get
            If _quickProjects Is Nothing Then
                _quickProjects = New ObservableCollection(Of Object)
            End If
            Return _quickProjects
        End Get
        Set
            ' Compares through the getter, which never returns Nothing, so assigning Nothing still
            ' counts as a change.
            If Equals(QuickProjects, value) Then
                Exit Property
            End If
            _quickProjects = value
            ' Nothing is stored unconverted, and the next read replaces it with a new empty
            ' collection.
            If Not _quickProjects Is Nothing Then
                _quickProjects = ConfigurationService.ToCommonConfigurations(_quickProjects)
            End If
            OnPropertyChanged(NameOf(QuickProjects))
        End Set
    End Property

#Region "Constructors"
    Public Sub New(name As String)
        MyBase.New(name)
    End Sub
#End Region

End Class
End Namespace
