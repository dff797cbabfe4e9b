' Job parameter keys, each equal to its member name, plus one placeholder value kept in a separate
' class.
Namespace Constants
    Public Class JobParameterNames

        Public Const EntityClassId As String = "EntityClassId"
        Public Const EntityId As String = "EntityId"
        Public Const FileId As String = "FileId"
        Public Const FileVersionId As String = "FileVersionId"
        ''' <summary>
        ''' Differs from FileVersionId only by the trailing s, so exact string comparison keeps the
        ''' two keys apart.
        ''' </summary>
        Public Const FileVersionIds As String = "FileVersionIds"

        Public Const ParentItemId As String = "ParentItemId"
        Public Const ParentFileId As String = "ParentFileId"
        Public Const ParentChangeOrderId As String = "ParentChangeOrderId"
        Public Const ParentCustomObjectId As String = "ParentCustomObjectId"

        Public Const ChangeOrderId As String = "ChangeOrderId"

        Public Const NoEntityJob As String = "NoEntityJob"

        Public Const QueuedByUserName As String = "QueuedByUserName"
        Public Const QueuedDate As String = "QueuedDate"
        Public Const QueuedTime As String = "QueuedTime"
        Public Const JobProcessorKey As String = "JobProcessorKey"
        Public Const JobGroupKey As String = "JobGroupKey"

        Public Const ItemId As String = "ItemId"
        Public Const JobResubmitCount As String = "JobResubmitCount"

    End Class

    Public Class JobParameterValues

        ''' <summary>
        ''' Holds the percent-wrapped token "%EntityId%", not the key "EntityId" held by the
        ''' same-named member of JobParameterNames.
        ''' </summary>
        Public Const EntityId As String = "%EntityId%"

    End Class
End Namespace
