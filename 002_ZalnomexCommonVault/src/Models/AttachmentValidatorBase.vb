Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Models

Namespace Models
''' <summary>
''' Must be subclassed; every new instance starts with three empty collections, which raise change
''' notifications on edits but can be replaced through their public setters.
''' </summary>
Public MustInherit Class AttachmentValidatorBase
    Inherits ConfigurationBase

    Public Property ParentConditionLists As New ObservableCollection(Of ConditionList)

    Public Property AttachmentExtensions As New ObservableCollection(Of Extension)

    Public Property Jobs As New ObservableCollection(Of JobBase)

    ''' <summary>
    ''' Both checks default to on, the same as in AttachmentCollectorBase.
    ''' </summary>
    Public Property ValidateState As Boolean = True

    Public Property ValidateRevision As Boolean = True

#Region "Constructor"
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Only forwards the name to ConfigurationBase; the property initializers run after that base
    ''' call.
    ''' </summary>
    Public Sub New(name As String)
        MyBase.New(name)
    End Sub
#End Region
End Class
End Namespace
