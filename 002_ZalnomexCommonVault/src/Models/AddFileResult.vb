' Holds the outcome of adding a file to the vault: a success flag, the added file iteration and a
' message. Both path properties are computed on first read and then cached, and the file path is
' built from the folder path.
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Vault.Services

Namespace Models

Public Class AddFileResult
    Public Property Success As Boolean
    Public Property AddedFile As FileIteration
    Public Property Message As String

    Private _vaultFolderFullName As String
    Public ReadOnly Property VaultFolderFullName As String
        Get
            If _vaultFolderFullName Is Nothing Then
                ' Needs AddedFile set. The first read makes one document service call through the
                ' shared VaultService connection.
                _vaultFolderFullName = VaultService.Instance.Connection.WebServiceManager.DocumentService.GetFolderById(AddedFile.FolderId).FullName
            End If
            Return _vaultFolderFullName
        End Get
    End Property

    Private _vaultFileFullName As String
    Public ReadOnly Property VaultFileFullName As String
        Get
            If _vaultFileFullName Is Nothing Then
                ' For example, folder A/B and file name C.ipt give A/B/C.ipt.
                _vaultFileFullName = VaultFolderFullName & "/" & AddedFile.EntityName
            End If
            Return _vaultFileFullName
        End Get
    End Property

    Public Sub New(success As Boolean, addedFile As FileIteration, message As String)
        Me.Success = success
        Me.Message = message
        Me.AddedFile = addedFile
    End Sub
End Class
End Namespace
