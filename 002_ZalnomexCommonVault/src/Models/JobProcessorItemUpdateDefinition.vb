' Holds the target values for an item update job: lifecycle definition and state, category,
' revision definition and revision, all as plain text. The constructor only passes its names to
' JobProcessorBase, so every value starts as Nothing. Each setter compares ordinally and
' case-sensitively, stores a differing value and raises NotifyPropertyChanged, and assigning
' Nothing over Nothing changes nothing.
Imports Zalnomex.Common.Vault.Enums

Namespace Models
Public Class JobProcessorItemUpdateDefinition
    Inherits JobProcessorBase

    Public Sub New()
        MyBase.New("Item update definition", "Item.Update.Definition")
    End Sub

    Private _LifeCycleDefinition As String
    Public Property LifeCycleDefinition As String
        Get
            Return _LifeCycleDefinition
        End Get
        Set(value As String)
            If String.Equals(_LifeCycleDefinition, value, StringComparison.Ordinal) Then Return
            _LifeCycleDefinition = value
            NotifyPropertyChanged(NameOf(LifeCycleDefinition))
        End Set
    End Property

    Private _LifeCycleState As String
    ''' <summary>
    ''' The state is not checked against LifeCycleDefinition, so any text is accepted in any order
    ''' of assignment.
    ''' </summary>
    Public Property LifeCycleState As String
        Get
            Return _LifeCycleState
        End Get
        Set(value As String)
            If String.Equals(_LifeCycleState, value, StringComparison.Ordinal) Then Return
            _LifeCycleState = value
            NotifyPropertyChanged(NameOf(LifeCycleState))
        End Set
    End Property

    Private _Category As String
    ''' <summary>
    ''' Kept separately from the Category on the export base; the two classes share no storage.
    ''' </summary>
    Public Property Category As String
        Get
            Return _Category
        End Get
        Set(value As String)
            If String.Equals(_Category, value, StringComparison.Ordinal) Then Return
            _Category = value
            NotifyPropertyChanged(NameOf(Category))
        End Set
    End Property

    Private _RevisionDefinition As String
    Public Property RevisionDefinition As String
        Get
            Return _RevisionDefinition
        End Get
        Set(value As String)
            If String.Equals(_RevisionDefinition, value, StringComparison.Ordinal) Then Return
            _RevisionDefinition = value
            NotifyPropertyChanged(NameOf(RevisionDefinition))
        End Set
    End Property

    Private _Revision As String
    ''' <summary>
    ''' Revision is not validated against RevisionDefinition either, so the two can be set in either
    ''' order.
    ''' </summary>
    Public Property Revision As String
        Get
            Return _Revision
        End Get
        Set(value As String)
            If String.Equals(_Revision, value, StringComparison.Ordinal) Then Return
            _Revision = value
            NotifyPropertyChanged(NameOf(Revision))
        End Set
    End Property

End Class
End Namespace
