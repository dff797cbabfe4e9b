' Abstract configuration base that holds a restriction message plus observable lists of
' restriction condition lists, restriction target states, jobs, pre- and post-condition lists,
' properties to copy and properties to set. Every list starts empty for each instance, so derived
' classes and callers can add to them directly.
Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Vault.Models

Namespace Models
Public MustInherit Class LifeCycleChangeActionBase
    Inherits ConfigurationBase

    Private _RestrictionMessage As String
    Public Property RestrictionMessage As String
        Get
            Return Me._RestrictionMessage
        End Get
        Set(ByVal value As String)
            ' Ordinal, case-sensitive comparison; an identical message is not reassigned.
            If String.Equals(Me._RestrictionMessage, value, StringComparison.Ordinal) Then Return
            Me._RestrictionMessage = value
        End Set
    End Property

    Public Property RestrictionConditionLists As New ObservableCollection(Of ConditionList)
    Public Property RestrictionToStates As New ObservableCollection(Of RestrictionToState)

    Public Property Jobs As New ObservableCollection(Of JobBase)

    Public Property PreConditionLists As New ObservableCollection(Of ConditionList)
    Public Property PostConditionLists As New ObservableCollection(Of ConditionList)

    Public Property CopyProperties As New ObservableCollection(Of CopyProperty)

    Public Property SetProperties As New ObservableCollection(Of SetProperty)

    ''' <summary>
    ''' Takes only the configuration name. The derived classes shown here assign DisplayName
    ''' themselves after this call.
    ''' </summary>
    Public Sub New(name As String)
        MyBase.New(name)
    End Sub

End Class
End Namespace
