Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Vault.Models

Namespace Models
    ''' <summary>
    ''' The "General" section of a profile: which explorer commands and tabs are offered, the
    ''' users, computers and their groups, the job groups, the template folder of "New file" and
    ''' how attachments are validated and filtered.
    ''' </summary>
    Public Class iToolsGeneralConfiguration
        Inherits ConfigurationBase

#Region "Switches"
        Public Property EnableNumberReserve As Boolean
        Public Property EnableQuickNewFileDialog As Boolean
        Public Property EnableAttachmentManager As Boolean
        Public Property EnableWorkFolderManager As Boolean
        Public Property EnableFoldersReplication As Boolean
        Public Property EnableAttachFromDisc As Boolean
        Public Property EnableUsesWhereUsed As Boolean
        Public Property EnableAttachmentTab As Boolean
        ''' <summary>
        ''' A file's data card also shows its item's card, an item's card the cards of its files.
        ''' </summary>
        Public Property EnableCombinedItemFileDataCard As Boolean
#End Region

#Region "Attachments"
        Public Property ValidateAttachmentStateInAttachmentWindow As Boolean
        Public Property ValidateAttachmentRevisionInAttachmentWindow As Boolean
        Public Property ValidateAttachmentStateOnAttachmentTab As Boolean
        Public Property ValidateAttachmentRevisionOnAttachmentTab As Boolean

        ''' <summary>
        ''' The attachments tab lists only the attachments that pass these lists.
        ''' </summary>
        Public Property AttachmentTabAttachmentsConditionLists As New ObservableCollection(Of ConditionList)
#End Region

        ''' <summary>
        ''' The vault folder whose files "New file" offers as templates.
        ''' </summary>
        Public Property QuickNewTemplatesFolder As Autodesk.Connectivity.WebServices.Folder

        Public Property JobGroups As New ObservableCollection(Of JobGroup)

#Region "Users and computers"
        Private _users As ObservableCollection(Of Object)
        Public Property Users As ObservableCollection(Of Object)
            Get
                _users = ToConfigurations(_users)
                Return _users
            End Get
            Set(value As ObservableCollection(Of Object))
                _users = value
            End Set
        End Property

        Private _userGroups As ObservableCollection(Of Object)
        Public Property UserGroups As ObservableCollection(Of Object)
            Get
                _userGroups = ToConfigurations(_userGroups)
                Return _userGroups
            End Get
            Set(value As ObservableCollection(Of Object))
                _userGroups = value
            End Set
        End Property

        Private _computers As ObservableCollection(Of Object)
        Public Property Computers As ObservableCollection(Of Object)
            Get
                _computers = ToConfigurations(_computers)
                Return _computers
            End Get
            Set(value As ObservableCollection(Of Object))
                _computers = value
            End Set
        End Property

        Private _computerGroups As ObservableCollection(Of Object)
        Public Property ComputerGroups As ObservableCollection(Of Object)
            Get
                _computerGroups = ToConfigurations(_computerGroups)
                Return _computerGroups
            End Get
            Set(value As ObservableCollection(Of Object))
                _computerGroups = value
            End Set
        End Property
#End Region

        Public Sub New()
            MyBase.New()
        End Sub

    End Class
End Namespace
