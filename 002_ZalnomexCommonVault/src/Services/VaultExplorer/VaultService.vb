' Extends the shared vault service with Vault Explorer property writing. The public
' SetPropertyValue overloads wrap one entity and its property-value map into a dictionary and pass
' it to SetPropertyValues. That method sends non-file entities to the base class and writes file
' properties through the explorer utility. Each constructor stores itself in the shared Instance,
' so Instance returns the service built most recently. SynchronizeItemFileProperties uses the same
' path to copy values from one entity onto another.
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models

Imports AWS = Autodesk.Connectivity.WebServices
Imports ACET = Autodesk.Connectivity.Explorer.ExtensibilityTools
Imports ACE = Autodesk.Connectivity.Explorer.Extensibility
Imports VE = Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports VC = Autodesk.DataManagement.Client.Framework.Vault.Currency


Namespace Services.VaultExplorer

    Public Class VaultService
        Inherits Zalnomex.Common.Vault.Services.VaultService

#Region "Constructors"
        Public Sub New(webService As AWS.IWebService, Optional authenticationFlags As VC.Connections.AuthenticationFlags = VC.Connections.AuthenticationFlags.Standard)
            MyBase.New(webService, authenticationFlags)
            _instance = Me
        End Sub

        Public Sub New(webService As Autodesk.Connectivity.WebServicesTools.WebServiceManager, Optional authenticationFlags As VC.Connections.AuthenticationFlags = VC.Connections.AuthenticationFlags.Standard)
            MyBase.New(webService, authenticationFlags)
            _instance = Me
        End Sub

        ''' <summary>
        ''' Takes its connection from the running explorer application and keeps the application so
        ''' ExplorerUtils can be obtained from it instead of being loaded with credentials.
        ''' </summary>
        Public Sub New(app As ACE.IApplication)
            MyBase.New(app.Connection)
            Me.ExplorerApplication = app
            _instance = Me
        End Sub

        Public Sub New(con As VC.Connections.Connection)
            MyBase.New(con)
            _instance = Me
        End Sub

        Public Sub New(Optional logIn As Boolean = False)
            MyBase.New(logIn)
            _instance = Me
        End Sub

#End Region

#Region "Properties"

        Public Property ExplorerApplication As ACE.IApplication = Nothing

        Private Shared Property _instance As VaultService

        Public Shared ReadOnly Property Instance As VaultService
            Get
                Return _instance
            End Get
        End Property

        Private _explorerUtils As ACET.IExplorerUtil = Nothing
        Public ReadOnly Property ExplorerUtils As ACET.IExplorerUtil
            Get
                ' Cached after the first read, so a later change to ExplorerApplication or to the
                ' connection does not replace it; ExplorerApplication must be set before the first
                ' read for the application route to be taken.
                If _explorerUtils Is Nothing Then
                    If ExplorerApplication Is Nothing Then
                        ' Without a host application, a standalone utility is loaded with the
                        ' current connection's server, vault, user and ticket.
                        _explorerUtils = ACET.ExplorerLoader.LoadExplorerUtil(Me.Connection.Server, Me.Connection.Vault, Me.Connection.UserID, Me.Connection.Ticket)
                    Else
                        _explorerUtils = ACET.ExplorerLoader.GetExplorerUtil(ExplorerApplication)
                    End If
                End If
                Return _explorerUtils
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Explorer overload for single entity and PropDefId and value
        ''' </summary>
        ''' <param name="ent"></param>
        ''' <param name="pVals"></param>
        ''' <returns></returns>
        Public Function SetPropertyValue(ByRef ent As VE.IEntity, pVals As Dictionary(Of AWS.PropDef, Object)) As IEnumerable(Of VE.IEntity)
            Dim kVP As New Dictionary(Of VE.IEntity, Dictionary(Of AWS.PropDef, Object))
            kVP.Add(ent, pVals)
            Return Me.SetPropertyValues(kVP)
        End Function

        ''' <summary>
        ''' Explorer overload for single entity and PropDefId and value
        ''' </summary>
        ''' <param name="ent"></param>
        ''' <param name="pName"></param>
        ''' <param name="val"></param>
        ''' <returns></returns>
        Public Function SetPropertyValue(ByRef ent As VE.IEntity, pName As String, val As Object) As IEnumerable(Of VE.IEntity)
            ' Looks up definitions through the base type's shared Instance, keyed by the entity
            ' class server id, and matches the display name ignoring case; First throws
            ' InvalidOperationException when no definition has that name.
            Dim pDef = Zalnomex.Common.Vault.Services.VaultService.Instance.PropertyDefinitions(ent.EntityClass.ServerId).First(Function(pd) pd.DispName.ToUpper = pName.ToUpper)

            Dim pDict = New Dictionary(Of AWS.PropDef, Object)
            pDict(pDef) = val
            Dim kVP As New Dictionary(Of VE.IEntity, Dictionary(Of AWS.PropDef, Object))
            kVP.Add(ent, pDict)
            Return Me.SetPropertyValues(kVP)

        End Function


        ''' <summary>
        ''' Extension to vault API for Client Users
        ''' </summary>
        ''' <param name="ent"></param>
        ''' <param name="pVals"></param>
        Public Function SetPropertyValue(ByRef ent As AWS.File, pVals As Dictionary(Of AWS.PropDef, Object)) As IEnumerable(Of VE.IEntity)
            Dim kPvp As New Dictionary(Of VE.IEntity, Dictionary(Of AWS.PropDef, Object))
            ' Wraps the web-service file in a FileIteration on this connection so it takes the
            ' same file route as explorer entities.
            kPvp.Add(New VE.FileIteration(Connection, ent), pVals)
            Return SetPropertyValues(kPvp)
        End Function


        ''' <summary>
        ''' Vault Explorer Overload
        ''' Accepts Entity and PropDef, PropValue Dictionary, Updates the entity and grabs the latest to refresh in UI
        ''' </summary>
        ''' <param name="ents"></param>
        Private Function SetPropertyValues(ByRef ents As Dictionary(Of VE.IEntity, Dictionary(Of AWS.PropDef, Object))) As IEnumerable(Of VE.IEntity)
            'This is to avoid locking of properties on checkedout files from being updated
            'Remove file iterations from ents and add them back to IdList via version history
            Dim IdList = New List(Of VE.IEntity)
            ' Every entity given comes back: the updated ones, and the others (unchanged, or of a class
            ' the base does not return) as given.
            Dim allEntities = ents.Keys.ToList
            ' Non-file entities are written by the base implementation, and whatever it returns
            ' starts the result list.
            IdList.AddRange(MyBase.SetPropertyValues(
                ents.
                Where(Function(ent) ent.Key.EntityClass.Id <> "FILE").
                ToDictionary(Function(ent) ent.Key, Function(ent) ent.Value)
                ).ToList)

            ' Because ents is ByRef, this reassignment replaces the caller's dictionary with one
            ' holding only the file entries.
            ents = ents.
                        Where(Function(ent) ent.Key.EntityClass.Id = "FILE").
                        ToDictionary(Function(ent) ent.Key, Function(ent) ent.Value)

            LoadPropertyValuesByPropertyValueKeys(ents)
            RemoveNoNeedOfUpdateProperties(ents)

            ' Files whose value map is empty after the two previous calls are left out here and
            ' are returned only as given, in the final step.
            Dim VaultUserFileEntities = ents.ToList.
                        Where(Function(kvp) kvp.Key.EntityClass.ServerId = "FILE").
                        Where(Function(kvp) kvp.Value.Any).
                        Select(Function(kvp) New With {kvp.Key, kvp.Value}).
                        ToDictionary(Function(x) x.Key, Function(y) y.Value)

            'update file properties
            If VaultUserFileEntities.Count > 0 Then
                ' Every file is checked before any is written, so one locked, checked-out or
                ' unsupported file aborts the whole batch; an error inside the loop can still stop
                ' after earlier files were updated.
                If VaultUserFileEntities.Any(Function(ent) DirectCast(ent.Key, VE.FileIteration).IsLocked OrElse DirectCast(ent.Key, VE.FileIteration).IsCheckedOut = True OrElse Not PdefsSupported(ent)) Then
                    Throw New Exception("File(s) locked, checked out or not supporting property, update property(s) aborted")
                Else
                    For Each ent In VaultUserFileEntities

                        Try
                            Dim aFile As AWS.File = DirectCast(ent.Key, VE.FileIteration)
                            ExplorerUtils.UpdateFileProperties(aFile, ent.Value)
                        Catch ex As Exception
                            ' Only the original exception's message is kept; its type and stack
                            ' are not carried on.
                            Throw New Exception("Failed update property(s): " & ex.Message)
                        End Try
                    Next
                End If
            End If

            'Add the updated Entity to the IdList
            If VaultUserFileEntities.Any Then
                Dim WsDocSvc As AWS.DocumentService = Connection.WebServiceManager.DocumentService

                ' Latest versions are fetched by master id so the caller gets iterations that
                ' carry the new values rather than the ones passed in.
                Dim aFiles = WsDocSvc.GetLatestFilesByMasterIds(VaultUserFileEntities.Keys.Select(Function(x) x.EntityMasterId).ToArray)
                ' If nothing comes back, or the first result has no name, none of the fetched
                ' files are added, and the final step falls back to the given entities.
                If aFiles IsNot Nothing AndAlso aFiles.Any AndAlso aFiles.First.Name IsNot Nothing Then
                    IdList.AddRange(aFiles.Select(Function(e) New VE.FileIteration(Connection, e)).ToArray())
                End If
            End If

            'IdList is used to refresh UI
            Dim allFiles = allEntities.Where(Function(e) Not IdList.Any(Function(e2) e2.EntityMasterId = e.EntityMasterId)).ToList
            ' For example, take a folder, a file A with one changed value and a file B whose map
            ' became empty. The list so far holds the base result for the folder and the latest A.
            ' B matches no master id in it and is appended as given, giving three entries.
            If allFiles.Any() Then
                IdList.AddRange(allFiles)
            End If

            Return IdList.ToArray

        End Function

        Public Function SynchronizeItemFileProperties(sourceEntity As VE.IEntity, targetEntity As VE.IEntity, itemFileSynchronizations As IEnumerable(Of ItemFileSyncronization)) As VE.IEntity

            ' Each synchronization row becomes one copy pair, with its first definition as the
            ' source and its second as the target.
            Dim CopyProperties = itemFileSynchronizations.Select(Function(x) New CopyProperty With {.FromPropertyDefinition = x.PropertyDefinition1, .ToPropertyDefinition = x.PropertyDefinition2}).ToArray

            ' Reads the source entity's values for these pairs; the keys of the result are then
            ' attached to the target and written on it.
            Dim NewValues = GetCopyProperties(sourceEntity, CopyProperties)

            ' The definitions are attached to the target before values are set, and the returned
            ' entity replaces targetEntity.
            targetEntity = UpdatePropertyDefinitions(targetEntity.ToSingleArray(), NewValues.Keys.ToArray(), AddOrRemove.Add).First

            ' Takes the first entity of the refreshed list, which for a file is its latest version
            ' when one was fetched.
            Return SetPropertyValue(targetEntity, NewValues).FirstOrDefault

        End Function


    End Class

End Namespace
