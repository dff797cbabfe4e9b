' Evaluates property conditions against Vault entity property values, compares the lifecycle state
' or revision of two file or item entities, and resolves the entity a job refers to from its
' parameters. ValidateCondition finds the property instance whose definition id matches the
' condition and applies the chosen comparison. IsSameState and IsSameRevision read each side
' according to its entity class (FILE or ITEM) and compare the results case-insensitively. Both
' GetEntityByJob overloads copy job parameters into a dictionary for GetEntityByJobParams, which
' ResubmitJob relies on before it queues a copy of a job and deletes the original.
Imports System.IO
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.Connectivity.WebServicesTools
Imports Autodesk.DataManagement.Client.Framework
Imports Autodesk.DataManagement.Client.Framework.Currency.FolderExt
Imports Autodesk.DataManagement.Client.Framework.Vault
Imports Autodesk.DataManagement.Client.Framework.Vault.Settings
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Settings
Imports Zalnomex.Common.Vault.Enums
Imports Autodesk.DataManagement.Client.Framework.Forms.Controls
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties
Imports Zalnomex.Common.Vault.Config
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections
Imports Zalnomex.Common.Vault.Models
Imports Autodesk.DataManagement.Client.Framework.Vault.Extensibility
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Logging
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Enums.Item

Namespace Services
	Partial Public Class VaultService

#Region "Methods"


		''' <summary>
		''' Returns a Boolean result. An empty or missing property list fails every condition, even
		''' IsEmpty. If the list has no instance for the condition's property definition id, only
		''' IsEmpty passes.
		''' </summary>
		Public Function ValidateCondition(condition As Models.Condition, entityPropertyInstances As IEnumerable(Of PropInst))
			' No entity properties supplied
			If entityPropertyInstances Is Nothing OrElse Not entityPropertyInstances.Any Then
				' Condition failed
				Return False
			Else
				' Try and find associated property value
				Dim associatedPropertyInstance = entityPropertyInstances?.FirstOrDefault(Function(propertyInstance) propertyInstance.PropDefId = condition.PropertyDefinition.Id)

				' No associated property instance found
				If associatedPropertyInstance Is Nothing Then
					' Check if condition is equal to IsEmpty
					If condition.ValidationCondition = Enums.Condition.IsEmpty Then
						' No associated property instance found, but condition is still met
						Return True
					Else
						' No associated property instance found, condition failed
						Return False
					End If
				End If

				' A null Val fails both the positive and the negated text tests, so
				' DoesNotStartWith is not simply the opposite of StartsWith. For example, Val
				' "ABC-100" with Value "abc" passes StartsWith because the comparison is ordinal
				' and ignores case.
				Select Case condition.ValidationCondition
					Case Enums.Condition.StartsWith
						If associatedPropertyInstance.Val Is Nothing Then
							Return False
						Else
							Return associatedPropertyInstance.Val.ToString.StartsWith(condition.Value.ToString, StringComparison.OrdinalIgnoreCase)
						End If
					Case Enums.Condition.DoesNotStartWith
						If associatedPropertyInstance.Val Is Nothing Then
							Return False
						Else
							Return (Not associatedPropertyInstance.Val.ToString.StartsWith(condition.Value.ToString, StringComparison.OrdinalIgnoreCase))
						End If
					Case Enums.Condition.EndsWith
						If associatedPropertyInstance.Val Is Nothing Then
							Return False
						Else
							Return associatedPropertyInstance.Val.ToString.EndsWith(condition.Value.ToString, StringComparison.OrdinalIgnoreCase)
						End If
					Case Enums.Condition.DoesNotEndWith
						If associatedPropertyInstance.Val Is Nothing Then
							Return False
						Else
							Return (Not associatedPropertyInstance.Val.ToString.EndsWith(condition.Value.ToString, StringComparison.OrdinalIgnoreCase))
						End If
					Case Enums.Condition.Contains
						If associatedPropertyInstance.Val Is Nothing Then
							Return False
						Else
							Return associatedPropertyInstance.Val.ToString.Contains(condition.Value.ToString, StringComparison.OrdinalIgnoreCase)
						End If
					Case Enums.Condition.DoesNotContain
						If associatedPropertyInstance.Val Is Nothing Then
							Return False
						Else
							Return (Not associatedPropertyInstance.Val.ToString.Contains(condition.Value.ToString, StringComparison.OrdinalIgnoreCase))
						End If
					Case Enums.Condition.IsEmpty
						' Val is converted to a string here, so Nothing, "" and whitespace-only
						' values all count as empty. A null Val therefore passes IsEmpty and fails
						' IsNotEmpty.
						Return String.IsNullOrWhiteSpace(associatedPropertyInstance.Val)
					Case Enums.Condition.IsNotEmpty
						Return (Not String.IsNullOrWhiteSpace(associatedPropertyInstance.Val))
					Case Enums.Condition.Is
						If associatedPropertyInstance.Val Is Nothing Then
							Return False
						Else
							' Is and IsNot compare the raw values with Object.Equals. Case is not
							' ignored, and values of different types never match: a string Val "5"
							' does not equal an integer Value 5.
							Return associatedPropertyInstance.Val.Equals(condition.Value)
						End If
					Case Enums.Condition.IsNot
						If associatedPropertyInstance.Val Is Nothing Then
							Return False
						Else
							Return (Not associatedPropertyInstance.Val.Equals(condition.Value))
						End If
					Case Enums.Condition.GreaterThan
						If associatedPropertyInstance.Val Is Nothing Then
							Return False
						Else
							' The > and < operators are late-bound here, so the kind of comparison
							' depends on the runtime types of both values.
							Return (associatedPropertyInstance.Val > condition.Value)
						End If
					Case Enums.Condition.LessThan
						If associatedPropertyInstance.Val Is Nothing Then
							Return False
						Else
							Return (associatedPropertyInstance.Val < condition.Value)
						End If
					' Any enum value not handled above throws instead of returning a result.
					Case Else
						Throw New Exception("Illegal condition enum for validating conditions")
				End Select
			End If
		End Function

		''' <summary>
		''' For files, the state comes from lifecycle info; for items, it comes from the "State"
		''' property. An item with no state keeps an empty string, so two stateless items count as
		''' the same state. Any other entity class throws.
		''' </summary>
		Public Function IsSameState(sourceEntity As IEntity, targetEntity As IEntity, Optional parentProperties As IEnumerable(Of PropInst) = Nothing) As Boolean
			Dim sourceState As String = String.Empty
			Dim targetState As String = String.Empty

			Select Case sourceEntity.EntityClass.ServerId
				Case "FILE"
					sourceState = sourceEntity.ToFileIteration.LifecycleInfo.StateName
				Case "ITEM"
					Dim stateProperty = GetPropertyValue(sourceEntity, "State".ToPropertyDefinition().DispName)
					If stateProperty IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(stateProperty.Val) Then
						sourceState = stateProperty.Val.ToString
					Else
						'none state.
						'NOTE TO UNREGISTERED ITEMS!!!
					End If
				Case Else
					Throw New Exception("Unsupported entityclsssId")
			End Select

			Select Case targetEntity.EntityClass.ServerId
				Case "FILE"
					targetState = targetEntity.ToFileIteration.LifecycleInfo.StateName
				Case "ITEM"
					Dim stateProperty As PropInst = Nothing
					If parentProperties Is Nothing Then
						' With no parentProperties, the target's state is fetched by the property
						' display name, just as for the source.
						stateProperty = GetPropertyValue(targetEntity, "State".ToPropertyDefinition().DispName)
					Else
						' When parentProperties is supplied, it alone is searched by definition
						' id. If it lacks a state entry, the target state stays empty even if the
						' entity itself has one.
						stateProperty = parentProperties?.FirstOrDefault(Function(propertyInstance) propertyInstance.PropDefId = "State".ToPropertyDefinition().Id)
					End If
					If stateProperty IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(stateProperty.Val) Then
						targetState = stateProperty.Val.ToString
					Else
						'none state.
						'NOTE TO UNREGISTERED ITEMS!!!
					End If
				Case Else
					Throw New Exception("Unsupported entityclassId")
			End Select

			Return sourceState.Equals(targetState, StringComparison.OrdinalIgnoreCase)
		End Function

		''' <summary>
		''' Files use the revision label and items use the item revision. The comparison ignores
		''' case, so "a" and "A" count as the same revision. Any other entity class throws.
		''' </summary>
		Public Function IsSameRevision(sourceEntity As IEntity, targetEntity As IEntity) As Boolean
			Dim sourceRevision As String = String.Empty
			Dim targetRevision As String = String.Empty

			Select Case sourceEntity.EntityClass.ServerId
				Case "FILE"
					sourceRevision = sourceEntity.ToFileIteration.RevisionInfo.RevisionLabel
				Case "ITEM"
					sourceRevision = sourceEntity.ToItemRevision.Revision
				Case Else
					Throw New Exception("Unsupported entityclsssId")
			End Select

			Select Case targetEntity.EntityClass.ServerId
				Case "FILE"
					targetRevision = targetEntity.ToFileIteration.RevisionInfo.RevisionLabel
				Case "ITEM"
					targetRevision = targetEntity.ToItemRevision.Revision
				Case Else
					Throw New Exception("Unsupported entityclsssId")
			End Select

			Return sourceRevision.Equals(targetRevision, StringComparison.OrdinalIgnoreCase)
		End Function

		''' <summary>
		''' Builds a new job with the same type, description and priority, passes every parameter
		''' through, and queues it against the resolved entity. The original job is deleted only
		''' after queuing returns, so a failure while queuing leaves it in place. Duplicate
		''' parameter names make ToDictionary throw.
		''' </summary>
		Public Function ResubmitJob(job As Job) As Job
			Dim entity = GetEntityByJob(job)
			Dim jobd = New JobBase(job.Typ, job.Descr) With {.Priority = job.Priority}
			Dim pars = job.ParamArray.ToDictionary(Function(x) x.Name, Function(y) y.Val)
			' The four -1L arguments and Nothing are passed to QueueJobs unchanged; the first job
			' in its result is returned.
			Dim jobs = QueueJobs(entity.ToSingleArray, jobd.ToSingleArray, pars, -1L, -1L, -1L, -1L, Nothing)
			Connection.WebServiceManager.JobService.DeleteJobById(job.Id)
			Return jobs.First
		End Function

		''' <summary>
		''' Parameters are copied into a default case-sensitive dictionary, so a repeated key throws
		''' on Add.
		''' </summary>
		Public Function GetEntityByJob(job As Autodesk.Connectivity.JobProcessor.Extensibility.IJob) As IEntity
			Dim pars = New Dictionary(Of String, String)
			For Each param In job.Params
				pars.Add(param.Key, param.Value)
			Next
			Return GetEntityByJobParams(pars)
		End Function

		''' <summary>
		''' Same conversion as the IJob overload, but it reads Name and Val from the web-service
		''' job's ParamArray.
		''' </summary>
		Public Function GetEntityByJob(job As Job) As IEntity
			Dim pars = New Dictionary(Of String, String)
			For Each param In job.ParamArray
				pars.Add(param.Name, param.Val)
			Next
			Return GetEntityByJobParams(pars)
		End Function

		Public Function GetEntityByJobParams(params As Dictionary(Of String, String)) As IEntity
			Dim firstEntity As IEntity

			' EntityClassId is checked first and matched ignoring case. After that, the fixed keys
			' are tried in order, matched with exact case: FileVersionIds, FileVersionId, ItemId,
			' ChangeOrderId, FileId, NoEntityJob.
			If params.Keys.Any(Function(k) k.ToString.ToUpper = "EntityClassId".ToUpper) Then
				' When EntityClassId is present, an EntityId key is required: First throws if it
				' is absent, and Long.Parse throws if it is not numeric. For example,
				' EntityClassId "item" with EntityId "42" yields the item revision with id 42.
				Dim thisId = Long.Parse(params.First(Function(x) x.Key.ToUpper = "EntityId".ToUpper).Value.ToString)
				' The class value is upper-cased, so "file", "File" and "FILE" all select the file
				' branch.
				Select Case params.First(Function(x) x.Key.ToUpper = "EntityClassId".ToUpper).Value.ToUpper

					Case "FILE".ToUpper
						firstEntity = New FileIteration(Connection, Connection.WebServiceManager.DocumentService.GetFileById(thisId))
					Case "FLDR".ToUpper
						firstEntity = New Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.Folder(Connection, Connection.WebServiceManager.DocumentService.GetFolderById(thisId))
					Case "CUSTENT".ToUpper
						' Custom entity, item and change order lookups send a one-element id array
						' and take the first result.
						firstEntity = New CustomObject(Connection, Connection.WebServiceManager.CustomEntityService.GetCustomEntitiesByIds(New Long() {thisId}).First)
					Case "ITEM".ToUpper
						firstEntity = New ItemRevision(Connection, Connection.WebServiceManager.ItemService.GetItemsByIds(New Long() {thisId}).First)
					Case "CO".ToUpper
						firstEntity = New Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.ChangeOrder(Connection, Connection.WebServiceManager.ChangeOrderService.GetChangeOrdersByIds(New Long() {thisId}).First)
					Case Else
						Throw New Exception("Unknown EntityClassId")
				End Select
			ElseIf params.Keys.Any(Function(k) k.ToString = "FileVersionIds") Then
				' The parameter holds a comma-separated list of ids; the first one is used.
				firstEntity = New FileIteration(Connection, Connection.WebServiceManager.DocumentService.GetFileById(Long.Parse(params("FileVersionIds").ToString.Split(","c).First)))
			ElseIf params.Keys.Any(Function(k) k.ToString = "FileVersionId") Then
				' The single-id key is parsed as one long, unlike FileVersionIds above.
				firstEntity = New FileIteration(Connection, Connection.WebServiceManager.DocumentService.GetFileById(Long.Parse(params("FileVersionId").ToString)))
			ElseIf params.Keys.Any(Function(k) k.ToString = "ItemId") Then
				firstEntity = New ItemRevision(Connection, Connection.WebServiceManager.ItemService.GetItemsByIds(New Long() {Long.Parse(params("ItemId").ToString)}).First)
			ElseIf params.Keys.Any(Function(k) k.ToString = "ChangeOrderId") Then
				firstEntity = New Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.ChangeOrder(Connection, Connection.WebServiceManager.ChangeOrderService.GetChangeOrdersByIds(New Long() {Long.Parse(params("ChangeOrderId").ToString)}).First)
			ElseIf params.Keys.Any(Function(k) k.ToString = "FileId") Then
				' FileId is tried only after the version, item and change order keys, so it loses
				' to any of them when several are present.
				firstEntity = New FileIteration(Connection, Connection.WebServiceManager.DocumentService.GetFileById(Long.Parse(params("FileId").ToString)))
			ElseIf params.Keys.Any(Function(k) k.ToString = "NoEntityJob") Then
				' Jobs marked NoEntityJob resolve to Nothing, and callers must handle the missing
				' entity.
				firstEntity = Nothing
			Else
				' Parameters that match none of the recognised keys throw rather than returning
				' Nothing.
				Throw New Exception("Failed to identify entity type")
			End If
			Return firstEntity
		End Function

#End Region

	End Class
End Namespace
