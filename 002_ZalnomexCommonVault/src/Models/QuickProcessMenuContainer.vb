' Menu container for quick-process entries. It keeps them in an untyped collection that is created
' lazily and normalised through ConfigurationService whenever it is replaced.
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports System.Collections.ObjectModel

Namespace Models
Public Class QuickProcessMenuContainer
    Inherits MenuContainer

    Public Sub New(name As String)
        MyBase.New(name)
    End Sub

    ''' <summary>
    ''' This backing property is public; writing it directly skips the normalisation and the change
    ''' notification that QuickProcesses performs.
    ''' </summary>
    Public Property _quickProcesses As ObservableCollection(Of Object)

    Public Property QuickProcesses As ObservableCollection(Of Object)
        Get
            If _quickProcesses Is Nothing Then
                _quickProcesses = New ObservableCollection(Of Object)()
            End If
            Return _quickProcesses
        End Get
        Set(value As ObservableCollection(Of Object))
            ' Compares by reference through the getter. Assigning the same instance returns early,
            ' while assigning Nothing stores Nothing and the next read creates a fresh empty
            ' collection.
            If Object.Equals(QuickProcesses, value) Then Return
            _quickProcesses = value
            If _quickProcesses IsNot Nothing Then
                _quickProcesses = ConfigurationService.ToCommonConfigurations(_quickProcesses)
            End If
            OnPropertyChanged()
        End Set
    End Property

End Class
End Namespace
