' Holds the settings of one file attachment validator: the folder to scan and whether to descend
' into subfolders, the parent extensions that apply, whether attachments outside the parent folder
' or the target folder are reported, and whether attachments are hidden or made visible when their
' condition lists match. The constructor gives the base the fixed name "AttachmentValidatorFile"
' and stores the caller's text as DisplayName.
Imports System.Collections.ObjectModel
Imports Autodesk.Connectivity.WebServices
Imports PropertyChanged
Imports Zalnomex.Common.Vault.Enums

Namespace Models
    <AddINotifyPropertyChangedInterface>
    Public Class AttachmentValidatorFile
        Inherits AttachmentValidatorBase

        Public Property IncludeSubFolders As Boolean = True
        Public Property ScanFolder As Folder
        Public Property ParentExtensions As New ObservableCollection(Of Extension)
        Public Property ReportAttachmentsNotInParentFolder As Boolean = False 'This property instructs the class to flag attachments that are not inside propper parent folder
        Public Property ReportAttachmentsNotInTargetFolder As Boolean = False
        Public Property AttachmentTargetFolder As Folder
        Public Property MakeAttachmentHidden As Boolean = False
        Public Property MakeAttachmentVisible As Boolean = False
        Public Property MakeAttachmentHiddenConditionLists As New ObservableCollection(Of ConditionList)
        Public Property MakeAttachmentVisibleConditionLists As New ObservableCollection(Of ConditionList)

        Public Sub New(displayName As String)
            MyBase.New("AttachmentValidatorFile")
            Me.DisplayName = displayName
        End Sub

    End Class
End Namespace
