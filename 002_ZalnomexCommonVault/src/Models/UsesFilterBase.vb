' Abstract base for uses filters. Each filter holds condition lists, job queuer and attachment
' collector menu containers, and flags for validating attachment state and revision and for
' marking the filter as custom. Every collection starts empty for each instance.
Imports System.Collections.ObjectModel

Namespace Models
Public MustInherit Class UsesFilterBase
    Inherits Common.Models.ConfigurationBase

    Public Property ConditionLists As ObservableCollection(Of ConditionList) = New ObservableCollection(Of ConditionList)

    Public Property JobQueuerMenuContainers As ObservableCollection(Of JobQueuerMenuContainer) = New ObservableCollection(Of JobQueuerMenuContainer)

    Public Property AttachmentCollectorMenuContainers As ObservableCollection(Of AttachmentCollectorMenuContainer) = New ObservableCollection(Of AttachmentCollectorMenuContainer)

    Public Property ValidateAttachmentState As Boolean

    Public Property ValidateAttachmentRevision As Boolean

    Public Property IsCustom As Boolean

#Region "Constructors"
    Public Sub New()
    End Sub

    Public Sub New(name As String, displayName As String)
        MyBase.New(name)
        Me.DisplayName = displayName
    End Sub
#End Region
End Class
End Namespace
