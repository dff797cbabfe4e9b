' Wraps the sender and event arguments of a Vault web service add-file, move-file or check-in
' command. On first read it works out the affected entity, its full Vault path, the folders along
' that path and the application that issued the call. The constructors only store their inputs;
' each lookup against VaultService happens in a getter and is cached in a field, and a setter can
' supply the value instead. EntityFullname depends on FoldersInPath and, for move and check-in, on
' Entity.
Imports System.Reflection
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Utils
Imports Autodesk.Connectivity.WebServices
Imports System.IO
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Folder = Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.Folder

Namespace Models
Public Class WebserviceEntityInformation

    Dim _entryAssembly As Assembly
    Dim _callingAssembly As Assembly

    ''' <summary>
    ''' Declared without a type, so it holds Object; the getters branch on its runtime type with
    ''' TypeOf and cast it with DirectCast.
    ''' </summary>
    Dim _webServiceCommandEventArguments

    Dim _comment As String = String.Empty

    Friend VaultService As VaultService

    Public Property Entity As IEntity
        Get
            ' For add-file the entity is the destination folder, not the file; for move and
            ' check-in it is the latest iteration of the file, found by master id. Other argument
            ' types leave it Nothing, so the lookup is tried again on each read.
            If _entity Is Nothing Then
                Select Case True
                    Case TypeOf _webServiceCommandEventArguments Is AddFileCommandEventArgs
                        _entity = VaultService.Connection.FolderManager.GetFoldersByIds(DirectCast(_webServiceCommandEventArguments, AddFileCommandEventArgs).FolderId.ToSingleArray()).Values.First

                    Case TypeOf _webServiceCommandEventArguments Is MoveFileCommandEventArgs
                        Dim fileVault = VaultService.Connection.WebServiceManager.DocumentService.GetLatestFileByMasterId(DirectCast(_webServiceCommandEventArguments, MoveFileCommandEventArgs).FileMasterId)
                        _entity = New FileIteration(VaultService.Connection, fileVault)
                    Case TypeOf _webServiceCommandEventArguments Is CheckinFileCommandEventArgs
                        Dim fileVault = VaultService.Connection.WebServiceManager.DocumentService.GetLatestFileByMasterId(DirectCast(_webServiceCommandEventArguments, CheckinFileCommandEventArgs).FileMasterId)
                        _entity = New FileIteration(VaultService.Connection, fileVault)
                    Case Else
                        'do nothing
                End Select
            End If

            Return _entity
        End Get
        Set(value As IEntity)
            _entity = value
        End Set
    End Property

    Dim _entity As IEntity = Nothing

    Public Property EntityFullname As String
        Get
            ' An empty string counts as not yet computed, so for unsupported argument types the
            ' value stays empty and is rebuilt on every read.
            If String.IsNullOrEmpty(_entityFullname) Then


                Select Case True
                    Case TypeOf _webServiceCommandEventArguments Is AddFileCommandEventArgs
                        _entityFullname = FoldersInPath.Last.FullName & "/" & DirectCast(_webServiceCommandEventArguments, AddFileCommandEventArgs).FileName

                    Case TypeOf _webServiceCommandEventArguments Is MoveFileCommandEventArgs
                        _entityFullname = FoldersInPath.Last.FullName & "/" & Entity.EntityName

                    Case TypeOf _webServiceCommandEventArguments Is CheckinFileCommandEventArgs
                        'get foldername
                        'get filename
                        _entityFullname = FoldersInPath.Last.FullName & "/" & Path.GetFileName(If(String.IsNullOrWhiteSpace(DirectCast(_webServiceCommandEventArguments, CheckinFileCommandEventArgs).NewFileName), Entity.EntityName, DirectCast(_webServiceCommandEventArguments, CheckinFileCommandEventArgs).NewFileName))
                    Case Else
                        'do nothing
                End Select


            End If

            Return _entityFullname
        End Get

        Set(value As String)
            _entityFullname = value
        End Set
    End Property

    Dim _entityFullname As String = String.Empty

    Public Property FoldersInPath As IEnumerable(Of Folder)
        Get
            If _foldersInPath Is Nothing Then
                ' The folder comes from the add-file FolderId, from the move's DstFolderId, or for
                ' check-in from the FolderId of the latest file version. GetFoldersByIds returns a
                ' dictionary, and its first value is used.
                Select Case True
                    Case TypeOf _webServiceCommandEventArguments Is AddFileCommandEventArgs
                        _foldersInPath = VaultService.GetFoldersInPath(VaultService.Connection.FolderManager.GetFoldersByIds(New List(Of Long) From {DirectCast(_webServiceCommandEventArguments, AddFileCommandEventArgs).FolderId}).First.Value, True)
                    Case TypeOf _webServiceCommandEventArguments Is MoveFileCommandEventArgs
                        _foldersInPath = VaultService.GetFoldersInPath(VaultService.Connection.FolderManager.GetFoldersByIds(New List(Of Long) From {DirectCast(_webServiceCommandEventArguments, MoveFileCommandEventArgs).DstFolderId}).First.Value, True)
                    Case TypeOf _webServiceCommandEventArguments Is CheckinFileCommandEventArgs
                        Dim fileVault = VaultService.Connection.WebServiceManager.DocumentService.GetLatestFileByMasterId(DirectCast(_webServiceCommandEventArguments, CheckinFileCommandEventArgs).FileMasterId)
                        _foldersInPath = VaultService.GetFoldersInPath(VaultService.Connection.FolderManager.GetFoldersByIds(New List(Of Long) From {fileVault.FolderId}).First.Value, True)

                End Select


            End If

            ' Unsupported argument types get an empty sequence that is not cached, so the lookup
            ' runs again on the next read.
            If _foldersInPath Is Nothing Then Return Enumerable.Empty(Of Folder)
            Return _foldersInPath
        End Get
        Set(value As IEnumerable(Of Folder))
            _foldersInPath = value
        End Set
    End Property
    Dim _foldersInPath As IEnumerable(Of Folder) = Nothing

    Public Property SourceApp As ExecutingAssembly
        Set(value As ExecutingAssembly)
            _sourceApp = value
        End Set
        Get
            ' Undefined marks the value as not yet computed; if ProcessService also returns
            ' Undefined, the call repeats on the next read.
            If _sourceApp = ExecutingAssembly.Undefined Then
                _sourceApp = ProcessService.GetExecutingAssembly(_entryAssembly, _callingAssembly, _comment)
            End If

            Return _sourceApp
        End Get
    End Property
    Dim _sourceApp As ExecutingAssembly = ExecutingAssembly.Undefined

    Public Sub New(sender As Object, webServiceCommandEventArguments As Object, entryAssembly As Assembly, callingAssembly As Assembly)
        ' DirectCast throws InvalidCastException if sender is not an IWebService; the VaultService
        ' built here uses read-only authentication flags.
        Me.New(New VaultService(DirectCast(sender, IWebService), Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections.AuthenticationFlags.ReadOnly), webServiceCommandEventArguments, entryAssembly, callingAssembly)
    End Sub

    Public Sub New(vaultService As VaultService, webServiceCommandEventArguments As Object, entryAssembly As Assembly, callingAssembly As Assembly)
        Me.VaultService = vaultService
        If TypeOf webServiceCommandEventArguments Is AddFileCommandEventArgs Then
            ' Only add-file arguments supply a comment, and SourceApp later passes it to
            ' ProcessService; for other commands it stays empty.
            _comment = DirectCast(webServiceCommandEventArguments, AddFileCommandEventArgs).Comment
        End If

        Me._entryAssembly = entryAssembly
        Me._callingAssembly = callingAssembly

        ' Nothing is looked up here, so creating an instance makes no Vault calls.
        Me._webServiceCommandEventArguments = webServiceCommandEventArguments

    End Sub


End Class
End Namespace
