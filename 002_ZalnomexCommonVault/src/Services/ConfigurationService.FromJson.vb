Imports System.Collections.ObjectModel
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Utils

Namespace Services
	Partial Public Class ConfigurationService

#Region "Configuration from JSON"

		''' <summary>
		''' The configuration class of each Name a configuration is stored with.
		''' </summary>
		Private Shared ReadOnly ConfigurationTypes As New Dictionary(Of String, Type) From {
			{"PreProcessor - File", GetType(JobProcessorPreProcessorFile)},
			{"PreProcessor - Item", GetType(JobProcessorPreProcessorItem)},
			{"PreProcessor - Change Order", GetType(JobProcessorPreProcessorChangeOrder)},
			{"PreProcessor - Custom Object", GetType(JobProcessorPreProcessorCustomObject)},
			{"Inventor pdf", GetType(JobProcessorExportInventorPdf)},
			{"Inventor pdf3d", GetType(JobProcessorExportInventorPdf3d)},
			{"Inventor dwg", GetType(JobProcessorExportInventorDwg)},
			{"Inventor dwg3d", GetType(JobProcessorExportInventorDwg3d)},
			{"Inventor dxf", GetType(JobProcessorExportInventorDxf)},
			{"Inventor dwf", GetType(JobProcessorExportInventorDwf)},
			{"Inventor rfa", GetType(JobProcessorExportInventorRfa)},
			{"Inventor ifc", GetType(JobProcessorExportInventorIfc)},
			{"Inventor adsk", GetType(JobProcessorExportInventorAdsk)},
			{"Inventor stp", GetType(JobProcessorExportInventorStp)},
			{"Inventor sat", GetType(JobProcessorExportInventorSat)},
			{"Inventor igs", GetType(JobProcessorExportInventorIgs)},
			{"Inventor jt", GetType(JobProcessorExportInventorJt)},
			{"Inventor x_t", GetType(JobProcessorExportInventorXt)},
			{"Inventor x_b", GetType(JobProcessorExportInventorXb)},
			{"Inventor stl", GetType(JobProcessorExportInventorStl)},
			{"Inventor obj", GetType(JobProcessorExportInventorObj)},
			{"Inventor sheet metal dxf", GetType(JobProcessorExportInventorSheetMetalDxf)},
			{"Inventor image", GetType(JobProcessorExportInventorImage)},
			{"Inventor print", GetType(JobProcessorInventorPrint)},
			{"Item update", GetType(JobProcessorItemUpdate)},
			{"Item update definition", GetType(JobProcessorItemUpdateDefinition)},
			{"Inventor iLogic", GetType(JobProcessorInventoriLogic)},
			{"Image", GetType(JobProcessorExportImage)},
			{"Entity to disc - file", GetType(JobProcessorCopyFileToDisc)},
			{"Watermark - pdf", GetType(JobProcessorWatermarkPdf)},
			{"Autocad dwg", GetType(JobProcessorExportAutocadDwg)},
			{"Autocad dxf", GetType(JobProcessorExportAutocadDxf)},
			{"Autocad pdf", GetType(JobProcessorExportAutocadPdf)},
			{"Autocad electrical project pdf", GetType(JobProcessorExportAutocadElectricalProjectPdf)},
			{"Autocad dwf", GetType(JobProcessorExportAutocadDwf)},
			{"Entity delete - attachment", GetType(JobProcessorDeleteAttachment)},
			{"Detach attachments from item", GetType(JobProcessorDetachAttachmentFromItem)},
			{"Detach attachments from file", GetType(JobProcessorDetachAttachmentFromFile)},
			{"Synchronize attachment with item", GetType(JobProcessorSynchronizeAttachmentWithItem)},
			{"Word pdf", GetType(JobProcessorExportWordPdf)},
			{"Excel pdf", GetType(JobProcessorExportExcelPdf)},
			{"Visio pdf", GetType(JobProcessorExportVisioPdf)},
			{"Powerpoint pdf", GetType(JobProcessorExportPowerpointPdf)},
			{"Queue jobgroup", GetType(JobProcessorQueueJobGroup)},
			{"AttachmentCollectorBase", GetType(AttachmentCollectorBase)},
			{"AttachmentCollectorPdf", GetType(AttachmentCollectorPdf)},
			{"JobQueuerBase", GetType(JobQueuerBase)},
			{"JobRouter", GetType(JobRouter)},
			{"JobRouting", GetType(JobRouting)},
			{"JobPurger", GetType(JobPurger)},
			{"JobPurging", GetType(JobPurging)},
			{"Scheduled.Job.Purge", GetType(JobScheduledJobPurge)},
			{"Scheduled.Job.Route", GetType(JobScheduledJobRoute)},
			{"QuickNewFile", GetType(QuickNewFile)},
			{"QuickNewFolder", GetType(QuickNewFolder)},
			{"QuickProcess", GetType(QuickProcess)},
			{"QuickProjectFolder", GetType(QuickProjectFolder)},
			{"SynchronizationFile", GetType(SynchronizationFile)},
			{"SynchronizationFolder", GetType(SynchronizationFolder)},
			{"SynchronizationStatus", GetType(SynchronizationStatus)},
			{"UsesFilterFile", GetType(UsesFilterFile)},
			{"UsesFilterFolder", GetType(UsesFilterFolder)},
			{"UsesFilterItem", GetType(UsesFilterItem)},
			{"AttachmentValidatorFile", GetType(AttachmentValidatorFile)},
			{"LifeCycleChangeActionFile", GetType(LifeCycleChangeActionFile)},
			{"LifeCycleChangeActionItem", GetType(LifeCycleChangeActionItem)},
			{"LifeCycleChangeActionCustomObject", GetType(LifeCycleChangeActionCustomObject)},
			{"PathSchemeItemPropertyVault", GetType(PathSchemeItemPropertyVault)},
			{"PathSchemeItemStatic", GetType(PathSchemeItemStatic)},
			{"PathSchemeItemStringReplacer", GetType(PathSchemeItemStringReplacer)},
			{"PathSchemeItemVariable", GetType(PathSchemeItemVariable)},
			{"NamingSchemeItemAttachmentExtension", GetType(NamingSchemeItemAttachmentExtension)},
			{"NamingSchemeItemAttachmentName", GetType(NamingSchemeItemAttachmentName)},
			{"NamingSchemeItemModelStateName", GetType(NamingSchemeItemModelStateName)},
			{"NamingSchemeItemParentExtension", GetType(NamingSchemeItemParentExtension)},
			{"NamingSchemeItemParentName", GetType(NamingSchemeItemParentName)},
			{"NamingSchemeItemPropertyVault", GetType(NamingSchemeItemPropertyVault)},
			{"NamingSchemeItemPropertyVaultParentItem", GetType(NamingSchemeItemPropertyVaultParentItem)},
			{"NamingSchemeItemStatic", GetType(NamingSchemeItemStatic)},
			{"NamingSchemeItemVariable", GetType(NamingSchemeItemVariable)},
			{"VaultExplorerHiddenCommandBase", GetType(VaultExplorerHiddenCommandBase)},
			{"ComputerBase", GetType(ComputerBase)},
			{"ComputerGroupBase", GetType(ComputerGroupBase)},
			{"UserBase", GetType(UserBase)},
			{"UserGroupBase", GetType(UserGroupBase)}
		}

		''' <summary>
		''' Collections are read into new instances, so a setter that converts its items sees them.
		''' </summary>
		Private Shared ReadOnly ConfigurationJsonSettings As New JsonSerializerSettings With {.ObjectCreationHandling = ObjectCreationHandling.Replace}

		''' <summary>
		''' Turns a configuration read from JSON without its class (its ToString gives the JSON) into
		''' the class its Name stands for; a Name not listed is asked of ToNewCommonConfiguration and
		''' its handlers. Nothing when no class stands for the Name, unless a handler of
		''' OnToCommonConfiguration supplies the configuration. A configuration that already has its
		''' class is returned as it is.
		''' </summary>
		Public Shared Function ToCommonConfiguration(configuration As Object) As Object
			' An input that already derives from ConfigurationBase returns before any parsing, so
			' OnToCommonConfiguration is not raised for it and the same instance comes back.
			If TypeOf configuration Is ConfigurationBase Then Return configuration

			' The input's ToString must yield the text of a JSON object, as an untyped JObject
			' does. A Nothing input throws NullReferenceException here, and JObject.Parse throws
			' when the text is not a JSON object.
			Dim json = configuration.ToString()
			Dim jsonData = JObject.Parse(json)
			' Value(Of String) gives Nothing when Name is absent or JSON null. configurationType
			' then stays Nothing, the fallback lookup is skipped, and only an event handler can
			' produce a result.
			Dim name = jsonData.Value(Of String)("Name")

			Dim configurationType As Type = Nothing
			' The dictionary is tried first, and only a name it lacks reaches
			' ToNewCommonConfiguration. For a listed name such as "Inventor dwg", the preset
			' values that ToNewCommonConfiguration assigns (the dwg Configuration, starting
			' condition lists) are not applied. The object comes only from the JSON.
			If name IsNot Nothing AndAlso Not ConfigurationTypes.TryGetValue(name, configurationType) Then
				' The instance built here is used only to learn its runtime type and is then
				' dropped. Building it also raises OnToNewCommonConfiguration for the name. The ?.
				' operator keeps configurationType at Nothing when no Case matches.
				configurationType = ToNewCommonConfiguration(name)?.GetType()
			End If

			Dim returnConfiguration As Object = Nothing
			' The full original text is deserialized rather than jsonData, so every JSON property,
			' not only Name, fills the typed object. For example, {"Name":"Inventor pdf",...}
			' becomes a JobProcessorExportInventorPdf.
			If configurationType IsNot Nothing Then returnConfiguration = JsonConvert.DeserializeObject(json, configurationType, ConfigurationJsonSettings)

			' This runs for every input that is not already a ConfigurationBase, including ones
			' whose Name matched nothing. Handlers get the raw input, the parsed JObject and the
			' current result, so they can recognise further names from jsonData.
			RaiseEvent OnToCommonConfiguration(configuration, jsonData, returnConfiguration)

			' This may be Nothing when neither the dictionary, ToNewCommonConfiguration nor a
			' handler supplied a configuration. Callers such as ToCommonConfigurations add that
			' Nothing as is.
			Return returnConfiguration
		End Function

#End Region

#Region "Context menu condition lists"

		''' <summary>
		''' The cache is keyed by state name with the default ordinal string comparer, so "Released"
		''' and "released" get separate lists. A Nothing name throws ArgumentNullException in
		''' ContainsKey.
		''' </summary>
		Private Shared ReadOnly _notStateConditionList As New Dictionary(Of String, ConditionList)

		''' <summary>
		''' The negation of StateConditionList: State is not the given state. One list per state
		''' name, built on first use.
		''' </summary>
		Public Shared ReadOnly Property NotStateConditionList(stateName As String) As ConditionList
			Get
				' Checking before Add builds each list once. Later reads return the same instance,
				' so a change to its Conditions is seen by every caller.
				If Not _notStateConditionList.ContainsKey(stateName) Then
					' For stateName "Released", the label is "State: not Released" and the list
					' holds a single IsNot condition on State with value "Released".
					_notStateConditionList.Add(stateName, NewConditionList("State: not " & stateName, "State", Enums.Condition.IsNot, stateName))
				End If
				Return _notStateConditionList(stateName)
			End Get
		End Property

		''' <summary>
		''' This cache is kept apart from the exclude cache, so the same category name yields two
		''' distinct lists, one with Is and one with IsNot.
		''' </summary>
		Private Shared ReadOnly _includeCreateCategoryConditionList As New Dictionary(Of String, ConditionList)

		''' <summary>
		''' Entities of the given category: CategoryName is the name. One list per name.
		''' </summary>
		Public Shared ReadOnly Property IncludeCreateCategoryConditionList(categoryName As String) As ConditionList
			Get
				If Not _includeCreateCategoryConditionList.ContainsKey(categoryName) Then
					' For categoryName "Engineering", the label is "Create category: Engineering"
					' with one Is condition on CategoryName.
					_includeCreateCategoryConditionList.Add(categoryName, NewConditionList("Create category: " & categoryName, "CategoryName", Enums.Condition.Is, categoryName))
				End If
				Return _includeCreateCategoryConditionList(categoryName)
			End Get
		End Property

		''' <summary>
		''' The cache is keyed the same way as the include cache. The distinct "not " label prefix
		''' keeps the two lists apart when shown by name.
		''' </summary>
		Private Shared ReadOnly _excludeCreateCategoryConditionList As New Dictionary(Of String, ConditionList)

		''' <summary>
		''' Entities of any other category: CategoryName is not the name. One list per name.
		''' </summary>
		Public Shared ReadOnly Property ExcludeCreateCategoryConditionList(categoryName As String) As ConditionList
			Get
				If Not _excludeCreateCategoryConditionList.ContainsKey(categoryName) Then
					' For categoryName "Engineering", this gives "Create category: not
					' Engineering", matching every entity whose CategoryName differs.
					_excludeCreateCategoryConditionList.Add(categoryName, NewConditionList("Create category: not " & categoryName, "CategoryName", Enums.Condition.IsNot, categoryName))
				End If
				Return _excludeCreateCategoryConditionList(categoryName)
			End Get
		End Property

		''' <summary>
		''' This builder is shared by the three cached properties above. It calls
		''' ToPropertyDefinition on each call, so each list gets its own PropertyDefinition rather
		''' than one shared instance.
		''' </summary>
		Private Shared Function NewConditionList(name As String, propertyName As String, validationCondition As Enums.Condition, value As String) As ConditionList
			' ListValidation is not set, so the list uses the ConditionList default. Its
			' Conditions collection holds exactly one Condition built from the arguments.
			Return New ConditionList(name) With {
				.Conditions = New ObservableCollection(Of Condition) From {
					New Condition With {.PropertyDefinition = propertyName.ToPropertyDefinition, .ValidationCondition = validationCondition, .Value = value}
				}
			}
		End Function

#End Region

	End Class
End Namespace
