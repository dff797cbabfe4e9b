' Groups a parent entity with the attachments given to the constructor. It also keeps a list of
' attachment full file names, which starts empty.
Imports System.ComponentModel
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities

Namespace Models
Public Class AttachmentsAndParent
    Implements INotifyPropertyChanged

    Public Property Parent As IEntity

    Public Property Attachments As IEnumerable(Of IEntity)

    Public Property AttachmentFullFileNames As New List(Of String)

    ''' <summary>
    ''' This property is shared, so one value serves every instance, and setting it affects all of
    ''' them.
    ''' </summary>
    Public Shared Property AllParentsProperties As IEnumerable(Of PropInst)

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Constructor"
    Public Sub New(parent As IEntity, attachments As IEnumerable(Of IEntity))
        Me.Parent = parent
        Me.Attachments = attachments
    End Sub
#End Region
End Class
End Namespace
