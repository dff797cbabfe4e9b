Namespace Constants
''' <summary> Namen aller Views von Vault zum Speichern </summary>
Public Class VaultBrowserSaveViewIds

    ''' <summary> verknüpfte Dateien  </summary>
    Public Const AttachmentControlAttachments As String = "AttachmentControl.AttachmentsViewId"

    ''' <summary> verknüpfte dateien des items </summary>
    Public Const AttachmentCollectControlAttachments As String = "AttachmentControl.AttachmentsCollectViewId"

    ''' <summary> verknüpfte items </summary>
    Public Const EntityLinkedTo As String = "LinkedToControl.LinkedToViewId"

    ''' <summary> fehlplatzierte dateien </summary>
    Public Const AttachmentValidatorAttachmentsNotInParentFolder As String = "AttachmentValidatorAttachmentsNotInParentFolder.FileViewId"

    ''' <summary> fehlplatzierte dateien </summary>
    Public Const AttachmentValidatorAttachmentsNotInTargetFolder As String = "AttachmentValidatorAttachmentsNotInTargetFolder.FileViewId"

    ''' <summary> verknüpfte Dateien über den AttachmentManager </summary>
    Public Const AttachmentManagerFile As String = "Fenlatra.AttachmentManagerFile"

    ''' <summary> verknüpfte Dateien über den AttachmentManager </summary>
    Public Const AttachmentManagerAttachments As String = "Fenlatra.AttachmentManagerAttachments"

    ''' <summary> verknüpfte Items über den AttachmentManager </summary>
    Public Const AttachmentManagerItem As String = "Fenlatra.AttachmentManagerItem"

    ''' <summary> verknüpfte Dateien über den attachment manager -> select File </summary>
    Public Const AttachmentSelectWindow As String = "Fenlatra.AttachmentSelectWindow"

End Class
End Namespace
