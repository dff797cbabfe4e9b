' Settings for the attachment-delete job, whose job name is EntityDelete.Attachment; two
' independent flags select deletion on disc and in the vault.
Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Models

Namespace Models
Public Class JobProcessorDeleteAttachment
    Inherits JobProcessorBase

#Region "Properties"
    Public Property DeleteOnDisc As Boolean
    Public Property DeleteInVault As Boolean
    ''' <summary>
    ''' Starts as display text rather than a real path until a folder is assigned.
    ''' </summary>
    Public Property TargetPath As String = "No folder selected"

    Public Property AttachmentConditionLists As New ObservableCollection(Of ConditionList)
    Public Property DeleteOnDiscFileExtensions As New ObservableCollection(Of FileExtension)


#End Region

#Region "Ctor"
    Public Sub New()
      MyBase.New("Entity delete - attachment", "EntityDelete.Attachment")
    End Sub
#End Region
End Class
End Namespace
