' Adds rule-driven checks and follow-up work around lifecycle state changes of files, items and
' custom objects, using actions from the active profile. The constructor subscribes handlers to
' each entity kind's GetRestrictions, Pre and Post events. The handlers must run in that order for
' one change: GetRestrictions loads the entities into CurrentEntities and may block the change;
' Pre records which entities meet each action's pre-conditions; Post reloads the entities and, for
' those recorded, sets properties, syncs item and file properties and queues jobs. A shared
' VaultService, built from the last event sender, serves all calls.
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Forms
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Currency
Imports Zalnomex.Common
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Extension.iTools.Services
Imports Zalnomex.Extension.Services
Imports System.IO
Imports System.Reflection

Namespace Commands

	Public Class WebServiceCommands

		Sub New()

			' Registered on the whole AppDomain, so every failed assembly load in the process is
			' routed to ResolveVaultExplorer for as long as the process runs.
			AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf WebServiceCommands.ResolveVaultExplorer

			' File
			AddHandler DocumentServiceExtensions.UpdateFileLifecycleStateEvents.GetRestrictions, AddressOf UpdateStateEventsGetRestrictions
			' Each GetRestrictions event gets two handlers: the shared one stores the sender and
			' ensures a connection, and this one does the entity-specific checks.
			AddHandler DocumentServiceExtensions.UpdateFileLifecycleStateEvents.GetRestrictions, AddressOf UpdateFileLifecycleStateEventsGetRestrictions

			AddHandler DocumentServiceExtensions.UpdateFileLifecycleStateEvents.Pre, AddressOf UpdateFileLifecycleStateEventsPre
			AddHandler DocumentServiceExtensions.UpdateFileLifecycleStateEvents.Post, AddressOf UpdateFileLifecycleStateEventsPost

			' Item
			AddHandler ItemService.UpdateItemLifecycleStateEvents.GetRestrictions, AddressOf UpdateStateEventsGetRestrictions
			AddHandler ItemService.UpdateItemLifecycleStateEvents.GetRestrictions, AddressOf UpdateItemLifecycleStateEventsGetRestrictions

			AddHandler ItemService.UpdateItemLifecycleStateEvents.Pre, AddressOf UpdateItemLifecycleStateEventsPre
			AddHandler ItemService.UpdateItemLifecycleStateEvents.Post, AddressOf UpdateItemLifecycleStateEventsPost

			' CustomObject
			AddHandler CustomEntityService.UpdateCustomEntityLifecycleStateEvents.GetRestrictions, AddressOf UpdateStateEventsGetRestrictions
			AddHandler CustomEntityService.UpdateCustomEntityLifecycleStateEvents.GetRestrictions, AddressOf UpdateCustomObjectLifecycleStateEventsGetRestrictions

			AddHandler CustomEntityService.UpdateCustomEntityLifecycleStateEvents.Pre, AddressOf UpdateCustomObjectLifecycleStateEventsPre
			AddHandler CustomEntityService.UpdateCustomEntityLifecycleStateEvents.Post, AddressOf UpdateCustomObjectLifecycleStateEventsPost

		End Sub

		''' <summary>
		''' Resolves a failed load by its simple name, looking for "&lt;Name&gt;.dll" in the Vault
		''' Explorer install folder; version, culture and key in args.Name are ignored.
		''' </summary>
		Public Shared Function ResolveVaultExplorer(sender As Object, args As ResolveEventArgs) As Assembly
			Dim assemblyInfo = New AssemblyName(args.Name)
			Dim assemblyName = $"{assemblyInfo.Name}.dll"
			Dim targetFullPath = Path.Combine(ExtensionService.VaultExplorerInstallPath, assemblyName)

			' Returning Nothing lets the runtime treat the assembly as not found by this handler.
			If Not System.IO.File.Exists(targetFullPath) Then Return Nothing

			Return Assembly.LoadFrom(targetFullPath)
		End Function

#Region "Properties"

		''' <summary>
		''' Maps each action to the entities that met its pre-conditions; refilled by
		''' ValidatePreConditions and read by ValidatePostConditions, so Pre must run before Post.
		''' </summary>
		Public Property LifecycleStatePreValidatedEntities As New Dictionary(Of LifeCycleChangeActionBase, List(Of IEntity))

		''' <summary>
		''' Loaded by the GetRestrictions handlers and reused by the file and item Pre handlers,
		''' which do not reload it; Post handlers reload it.
		''' </summary>
		Public Property CurrentEntities As IEnumerable(Of IEntity)

		Public Property CurrentCustomObjectDefinition As CustEntDef

#End Region

#Region "Pontential Default Vault Service Replacement Set Source"

		''' <summary>
		''' Holds the sender of the latest GetRestrictions event; the VaultService getter casts it
		''' to IWebService when it must connect.
		''' </summary>
		Private Property _sender As Object

		Public ReadOnly Property VaultService As VaultExplorer.VaultService
			Get
				' When no shared instance exists or it is not connected, a new one is built from
				' the stored sender with standard authentication; the getter then returns the
				' shared Instance.
				If VaultExplorer.VaultService.Instance Is Nothing OrElse Not VaultExplorer.VaultService.Instance.IsConnected Then
					Dim connected As New VaultExplorer.VaultService(CType(_sender, IWebService), Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections.AuthenticationFlags.Standard)
				End If

				Return VaultExplorer.VaultService.Instance
			End Get
		End Property

#End Region

		Public ReadOnly Property LifeCycleChangeActionsFile As IEnumerable(Of LifeCycleChangeActionBase)
			Get
				' Active file actions from the active profile; with no active profile the result
				' is empty, so the file handlers do nothing.
				Return If(Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfile IsNot Nothing, Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfile.LifeCycleChangeBehavior.LifeCycleChangeActions.OfType(Of LifeCycleChangeActionBase).Where(Function(x) x.IsActive AndAlso TypeOf x Is LifeCycleChangeActionFile), Enumerable.Empty(Of LifeCycleChangeActionBase))
			End Get
		End Property

		Public ReadOnly Property LifeCycleChangeActionsItem As IEnumerable(Of LifeCycleChangeActionBase)
			Get
				' Same filter as the file actions, keeping only active item actions.
				Return If(Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfile IsNot Nothing, Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfile.LifeCycleChangeBehavior.LifeCycleChangeActions.OfType(Of LifeCycleChangeActionBase).Where(Function(x) x.IsActive AndAlso TypeOf x Is LifeCycleChangeActionItem), Enumerable.Empty(Of LifeCycleChangeActionBase))
			End Get
		End Property

		Public ReadOnly Property LifeCycleChangeActionsCustomObject As IEnumerable(Of LifeCycleChangeActionBase)
			Get
				' Same filter again, keeping only active custom object actions.
				Return If(Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfile IsNot Nothing, Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfile.LifeCycleChangeBehavior.LifeCycleChangeActions.OfType(Of LifeCycleChangeActionBase).Where(Function(x) x.IsActive AndAlso TypeOf x Is LifeCycleChangeActionCustomObject), Enumerable.Empty(Of LifeCycleChangeActionBase))
			End Get
		End Property

		Private Property _customObjectDefinitions As IEnumerable(Of CustEntDef)

		Private ReadOnly Property CustomObjectDefinitions As IEnumerable(Of CustEntDef)
			Get
				' Fetched on first use and cached for this object's lifetime, so definitions added
				' later are not seen.
				If _customObjectDefinitions Is Nothing Then _customObjectDefinitions = VaultService.GetCustomObjectDefinitions
				Return _customObjectDefinitions
			End Get
		End Property

#Region "StateChangeFunctions"

		''' <summary>
		''' Adds a restriction for each entity whose target state is one of the action's restricted
		''' states and whose restriction conditions are met; toStateIds(i) must line up with the
		''' i-th entity.
		''' </summary>
		Public Sub ValidateRestrictions(entities As IEnumerable(Of IEntity), actions As IEnumerable(Of LifeCycleChangeActionBase), args As Object, toStateIds As Long())
			Try
				For Each action As LifeCycleChangeActionBase In actions
					' Actions without restricted states are skipped and cost no lookups.
					If action.RestrictionToStates.Any Then
						Dim properties As IEnumerable(Of PropInst) = Enumerable.Empty(Of PropInst)
						' Reads each entity's lifecycle definition name, needed to turn restricted
						' state names into state ids.
						properties = VaultService.GetPropertyValues(entities, New PropDef() {Zalnomex.Common.Vault.Utils.ExtensionMethods.ToPropertyDefinition("LifeCycleDefinition")}).ToArray
						Dim conditionMetEntities = VaultService.ValidateConditions(entities, action.RestrictionConditionLists)
						For i As Integer = 0 To entities.Count - 1
							' First throws if the condition results lack this entity; the catch
							' below then blocks the change.
							Dim conditionMetEntity = conditionMetEntities.First(Function(x) x.Key.EntityIterationId = entities(i).EntityIterationId)
							Dim property_ = properties.FirstOrDefault(Function(x) x.EntityId = conditionMetEntity.Key.EntityIterationId)
							If property_ IsNot Nothing AndAlso property_.Val IsNot Nothing Then
								' The lifecycle definition is found by display name; if none
								' matches, First throws and the catch blocks the change.
								Dim states As LfCycState() = VaultService.LifeCycleDefinitions.First(Function(x) x.DispName = property_.Val.ToString).StateArray
								' Example: restricted states {"Released"}, entity 0 with
								' toStateIds(0) = 42; if the entity's definition has a state
								' "Released" with Id 42 and its conditions are met, a restriction
								' is added with the entity name and the action's message.
								If states.Where(Function(x) action.RestrictionToStates.Select(Function(x2) x2.DisplayName).ToArray.Contains(x.DispName)).ToArray.Any(Function(x) x.Id = toStateIds(i)) AndAlso conditionMetEntity.Value Then
									args.AddRestriction(New Autodesk.Connectivity.Extensibility.Framework.ExtensionRestriction(conditionMetEntity.Key.EntityName, action.RestrictionMessage))
								End If
							End If
						Next
					End If
				Next

			Catch ex As Exception
				' Any exception ends the loop, so a restriction is added to keep the state change
				' from proceeding unchecked.
				Library.ShowError(ex, ToString)
				args.AddRestriction(New Autodesk.Connectivity.Extensibility.Framework.ExtensionRestriction(ToString, ex.Message))
			End Try
		End Sub

		Public Sub ValidatePreConditions(ByVal entities As IEnumerable(Of IEntity), actions As IEnumerable(Of LifeCycleChangeActionBase))
			Try
				' Cleared first so entries from an earlier change do not leak into this one.
				LifecycleStatePreValidatedEntities.Clear()
				For Each action As LifeCycleChangeActionBase In actions
					Dim conditionMetEntities = VaultService.ValidateConditions(entities, action.PreConditionLists).ToConditionMetEntities
					' Only actions with at least one entity meeting the pre-conditions are
					' recorded, so Post ignores the others.
					If Not conditionMetEntities.IsNullOrEmpty Then LifecycleStatePreValidatedEntities.Add(action, conditionMetEntities.ToList)
				Next

			Catch ex As Exception
				Library.ShowError(ex, ToString)
			End Try
		End Sub

		Public Sub ValidatePostConditions(entities As IEnumerable(Of IEntity), actions As IEnumerable(Of LifeCycleChangeActionBase))
			Try
				Dim addins As Dictionary(Of LifeCycleChangeActionBase, List(Of IEntity)) = New Dictionary(Of LifeCycleChangeActionBase, List(Of IEntity))
				For Each lifecycleStatePreValidatedEntity As KeyValuePair(Of LifeCycleChangeActionBase, List(Of IEntity)) In LifecycleStatePreValidatedEntities
					' Matches by master id because Post reloads the latest versions, whose
					' iteration ids can differ from those recorded in Pre.
					Dim _entities As List(Of IEntity) = entities.Where(Function(entity) lifecycleStatePreValidatedEntity.Value.Any(Function(x) x.EntityMasterId = entity.EntityMasterId)).Select(Function(entity) entity).ToList
					addins.Add(lifecycleStatePreValidatedEntity.Key, _entities)
				Next
				For Each postValidateEntiy As KeyValuePair(Of LifeCycleChangeActionBase, List(Of IEntity)) In addins
					Dim postConditionsValidatedObjects = VaultService.ValidateConditions(postValidateEntiy.Value, postValidateEntiy.Key.PostConditionLists).ToConditionMetEntities
					' Once any entity of the group meets the post-conditions, every entity in the
					' group is processed below.
					If Not postConditionsValidatedObjects.IsNullOrEmpty Then
						For Each entity In postValidateEntiy.Value
							' Values copied from other properties come first; the action's fixed
							' SetProperties values are then added to the same collection.
							Dim overwriteProperties = VaultService.GetCopyProperties(entity, postValidateEntiy.Key.CopyProperties)
							postValidateEntiy.Key.SetProperties.ToList.ForEach(Sub(x) overwriteProperties.Add(x.PropertyDefinition, x.PropertyValue))
							' Keeps the original entity when the update returns no result, so
							' later steps still have an entity to work on.
							If overwriteProperties.Any Then entity = If(VaultService.SetPropertyValue(entity, overwriteProperties).FirstOrDefault(), entity)
							If TypeOf postValidateEntiy.Key Is LifeCycleChangeActionItem Then
								' Is Item
								Dim actionItem As LifeCycleChangeActionItem = CType(postValidateEntiy.Key, LifeCycleChangeActionItem)
								' Sync rules are split by direction so each direction's rules are
								' applied in one call.
								Dim itemFileSynchronizationToFile = actionItem.ItemFileSyncronizationConfiguration.ItemFileSyncronizations.Where(Function(x) x.Direction = ItemFileSynchronizationDirection.ItemToFile).ToArray
								Dim itemFileSynchronizationToItem = actionItem.ItemFileSyncronizationConfiguration.ItemFileSyncronizations.Where(Function(x) x.Direction = ItemFileSynchronizationDirection.FileToItem).ToArray
								If itemFileSynchronizationToFile.Any OrElse itemFileSynchronizationToItem.Any Then
									' Only the latest files of this item that meet the sync
									' conditions take part.
									Dim fileEntities As IEnumerable(Of IEntity) = VaultService.GetItemLatestFiles(entity.ToSingleArray)
									Dim conditionMetFileEntities = VaultService.ValidateConditions(fileEntities, actionItem.ItemFileSyncronizationConfiguration.ConditionLists).ToConditionMetEntities
									If conditionMetFileEntities.Any Then
										For Each conditionMetFileEntity In conditionMetFileEntities
											' Item-to-file runs first, and its returned file is
											' used for file-to-item, so the item reads the file's
											' updated values.
											If itemFileSynchronizationToFile.Any Then conditionMetFileEntity = VaultService.SynchronizeItemFileProperties(entity, conditionMetFileEntity, itemFileSynchronizationToFile)
											' The item is replaced with the returned version, so
											' the next file and the job queueing use it.
											If itemFileSynchronizationToItem.Any Then entity = VaultService.SynchronizeItemFileProperties(conditionMetFileEntity, entity, itemFileSynchronizationToItem)
										Next
									End If
								End If
							End If
							' Jobs are queued for each processed entity, whether or not item sync
							' ran, under the connected user's name.
							VaultService.QueueJobs(entity.ToSingleArray, postValidateEntiy.Key.Jobs, Nothing, -1, -1, -1, -1, VaultService.Connection.UserName)
						Next
					End If
				Next

			Catch ex As Exception
				Library.ShowError(ex, ToString)
			End Try
		End Sub

#End Region

		''' <summary>
		''' Runs first on every GetRestrictions event, storing the sender and making sure a
		''' connected shared service exists before the specific handlers use it.
		''' </summary>
		Public Sub UpdateStateEventsGetRestrictions(sender As Object, args As Object)
			_sender = sender
			If VaultExplorer.VaultService.Instance Is Nothing OrElse Not VaultExplorer.VaultService.Instance.IsConnected Then
				Dim connected As New VaultExplorer.VaultService(CType(sender, IWebService), Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections.AuthenticationFlags.Standard)
			End If
		End Sub

#Region "UpdateFileLifecycleStateEvents"

		Public Sub UpdateFileLifecycleStateEventsGetRestrictions(sender As Object, args As UpdateFileLifeCycleStateCommandEventArgs)
			_sender = sender
			If LifeCycleChangeActionsFile.Any Then
				' Loads the latest file versions by master id so conditions are checked on current
				' data.
				CurrentEntities = VaultService.Connection.WebServiceManager.DocumentService.GetLatestFilesByMasterIds(args.FileMasterIds).ToFileIterations
				ValidateRestrictions(CurrentEntities, LifeCycleChangeActionsFile, args, args.ToStateIds)
			End If
		End Sub

		Public Sub UpdateFileLifecycleStateEventsPre(sender As Object, args As UpdateFileLifeCycleStateCommandEventArgs)
			' Uses the entities loaded in GetRestrictions.
			If LifeCycleChangeActionsFile.Any Then ValidatePreConditions(CurrentEntities, LifeCycleChangeActionsFile)
		End Sub

		Public Sub UpdateFileLifecycleStateEventsPost(sender As Object, args As UpdateFileLifeCycleStateCommandEventArgs)
			If LifeCycleChangeActionsFile.Any Then
				' Reloaded after the change so post-conditions and updates see the new state.
				CurrentEntities = VaultService.Connection.WebServiceManager.DocumentService.GetLatestFilesByMasterIds(args.FileMasterIds).ToFileIterations
				ValidatePostConditions(CurrentEntities, LifeCycleChangeActionsFile)
			End If
		End Sub

#End Region

#Region "UpdateItemLifecycleStateEvents"

		Public Sub UpdateItemLifecycleStateEventsGetRestrictions(sender As Object, args As UpdateItemLifeCycleStateCommandEventArgs)
			_sender = sender
			If LifeCycleChangeActionsItem.Any Then
				' Loads the latest item revisions for the selected masters.
				CurrentEntities = VaultService.Connection.WebServiceManager.ItemService.GetLatestItemsByItemMasterIds(args.ItemMasterIds).ToItemRevisions
				ValidateRestrictions(CurrentEntities, LifeCycleChangeActionsItem, args, args.ToStateIds)
			End If
		End Sub

		Public Sub UpdateItemLifecycleStateEventsPre(sender As Object, args As UpdateItemLifeCycleStateCommandEventArgs)
			' Uses the item revisions loaded in GetRestrictions.
			If LifeCycleChangeActionsItem.Any Then ValidatePreConditions(CurrentEntities, LifeCycleChangeActionsItem)
		End Sub

		Public Sub UpdateItemLifecycleStateEventsPost(sender As Object, args As UpdateItemLifeCycleStateCommandEventArgs)
			If LifeCycleChangeActionsItem.Any Then
				' Reloaded after the change so the new state is seen.
				CurrentEntities = VaultService.Connection.WebServiceManager.ItemService.GetLatestItemsByItemMasterIds(args.ItemMasterIds).ToItemRevisions
				ValidatePostConditions(CurrentEntities, LifeCycleChangeActionsItem)
			End If
		End Sub

#End Region

#Region "UpdateCustomEntityLifecycleStateEvents"

		Public Sub UpdateCustomObjectLifecycleStateEventsGetRestrictions(sender As Object, args As UpdateCustomEntityLifeCycleStateCommandEventArgs)
			_sender = sender
			' Unlike the file and item handlers, this loads entities even when no custom object
			' action is active.
			CurrentEntities = VaultService.Connection.WebServiceManager.CustomEntityService.GetCustomEntitiesByIds(args.CustomEntityIds).ToCustomObjects
			' The definition is taken from the first entity; with no entities, First throws here.
			CurrentCustomObjectDefinition = CustomObjectDefinitions.First(Function(x) x.Id = CurrentEntities.First.ToCustomObject.Definition.Id)

			If LifeCycleChangeActionsCustomObject.Any Then ValidateRestrictions(CurrentEntities, LifeCycleChangeActionsCustomObject, args, args.ToStateIds)
		End Sub

		Public Sub UpdateCustomObjectLifecycleStateEventsPre(sender As Object, args As UpdateCustomEntityLifeCycleStateCommandEventArgs)
			' Uses the custom objects loaded in GetRestrictions.
			If LifeCycleChangeActionsCustomObject.Any Then ValidatePreConditions(CurrentEntities, LifeCycleChangeActionsCustomObject)
		End Sub

		Public Sub UpdateCustomObjectLifecycleStateEventsPost(sender As Object, args As UpdateCustomEntityLifeCycleStateCommandEventArgs)
			If LifeCycleChangeActionsCustomObject.Any Then
				' Reloaded after the change, then only entities recorded in Pre are processed.
				CurrentEntities = VaultService.Connection.WebServiceManager.CustomEntityService.GetCustomEntitiesByIds(args.CustomEntityIds).ToCustomObjects
				ValidatePostConditions(CurrentEntities, LifeCycleChangeActionsCustomObject)
			End If
		End Sub

#End Region

	End Class

End Namespace
