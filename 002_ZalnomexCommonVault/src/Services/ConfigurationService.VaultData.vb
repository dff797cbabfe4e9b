' Stores configuration objects as JSON in Vault options, reads them back, and offers shared,
' lazily built condition lists for filtering Vault entities by extension, provider, entity kind or
' lifecycle state. SaveScheduledJobs checks the configured JobsScheduled entries against the jobs
' scheduled on the server, creates the missing ones through AddScheduledJob, marks every entry
' read-only, and only then writes the collection through SaveVaultData. GetVaultData is the read
' side of that storage and deserializes whatever is kept under the given option name. Each
' condition list property creates its list on first read and caches it in a private shared backing
' property, so every later caller gets the same instance and sees any change made to it. State
' lists are cached per state name in dictionaries.
Imports System.Collections.ObjectModel
Imports Autodesk.Connectivity.Explorer.Extensibility
Imports Autodesk.Connectivity.WebServices
Imports Newtonsoft
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Utils


Namespace Services
Partial Public Class ConfigurationService
    Inherits Zalnomex.Common.Services.ConfigurationService

#Region "Job"
    ''' <summary>
    ''' Needs a live connection from VaultService.Instance, because both the server query and the
    ''' final save go through its WebServiceManager.
    ''' </summary>
    Public Shared Sub SaveScheduledJobs()
        Dim scheduledJobs As SchedJob() = VaultService.Instance.Connection.WebServiceManager.JobService.GetScheduledJobs()
        ' A null answer from the server is treated as "no jobs scheduled", so every configured
        ' entry then counts as missing and is added.
        If scheduledJobs Is Nothing Then scheduledJobs = {}

        ' Entries are matched to server jobs only by DisplayName, so an entry whose type already has
        ' a scheduled job on the server is never re-added, even if its other settings differ.
        ' DirectCast throws InvalidCastException if any entry is not a JobScheduledBase.
        For Each scheduledJob In JobsScheduled
            ' if scheduled job not active anymore -> create a new one
            If Not scheduledJobs.Any(Function(n) n.JobTyp = DirectCast(scheduledJob, JobScheduledBase).DisplayName) Then
                ' Runs before the read-only pass and the save, so a newly scheduled entry is
                ' created while it is still editable and is stored already flagged.
                AddScheduledJob(scheduledJob)
            End If
        Next

        ' always after added new Scheduler -> setting read-only
        For Each i In JobsScheduled
            ' Applies to every configured entry, not only the ones just added, so entries that
            ' already had a server job are also locked.
            i.IsReadOnly = True
        Next

        ' Saving after the read-only pass means the stored JSON holds the flag's final value, as
        ' far as the serializer writes that property.
        SaveVaultData(JobsScheduled, JobsScheduledConfigurationVaultStorageKey)
    End Sub

    ''' <summary>
    ''' Serializes with Json.NET default settings and writes the text to the Vault option named
    ''' storageName, replacing any value already stored under that name. GetVaultData reads it back
    ''' with the same name.
    ''' </summary>
    Public Shared Sub SaveVaultData(data As Object, storageName As String)
        Dim serialized As String = Newtonsoft.Json.JsonConvert.SerializeObject(data)
        VaultService.Instance.Connection.WebServiceManager.KnowledgeVaultService.SetVaultOption(storageName, serialized)
    End Sub

    ''' <summary>
    ''' Returns the default of T when the option is null, empty or only whitespace. That is Nothing
    ''' for reference types and the zero value for value types, so callers must handle that case
    ''' before using the result.
    ''' </summary>
    Public Shared Function GetVaultData(Of T)(storageName As String) As T
        Dim jsonString As String = VaultService.Instance.Connection.WebServiceManager.KnowledgeVaultService.GetVaultOption(storageName)
        If jsonString Is Nothing OrElse String.IsNullOrWhiteSpace(jsonString) Then
            Return Nothing
        Else
            ' Deserialization is handed to the base ConfigurationService, so its rules decide what
            ' happens to text that does not fit T.
            Return Zalnomex.Common.Services.ConfigurationService.DeserializeJsonString(Of T)(jsonString)
        End If
    End Function

    ''' <summary>
    ''' Has the command-item handler signature so it can be wired up as a placeholder; it ignores
    ''' sender and arguments and only shows the shared message.
    ''' </summary>
    Public Shared Sub CommandItemNotImplementedUntilRestart(sender As Object, e As CommandItemEventArgs)
        ShowNotImplementedMessage()
    End Sub

    ''' <summary>
    ''' Same placeholder role as the command handler, but with the selection-changed signature used
    ''' by detail tab panels.
    ''' </summary>
    Public Shared Sub DetailTabPanelNotImplementedUntilRestart(sender As Object, e As SelectionChangedEventArgs)
        ShowNotImplementedMessage()
    End Sub

    Public Shared Sub ShowNotImplementedMessage()
        ' A modal WPF message box; the calling thread waits until the user presses OK.
        System.Windows.MessageBox.Show("Command not implemented until restart", "Not implemented until restart", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
    End Sub
#End Region

#Region "File and Item ConditionList"

    ''' <summary>
    ''' Shared backing field for the getter below; it stays Nothing until the first read and then
    ''' holds the one cached list for the rest of the application's life.
    ''' </summary>
    Private Shared Property _inventorAndAutocadDrawingsConditionList As ConditionList
    Public Shared ReadOnly Property InventorAndAutocadDrawingsConditionList As ConditionList
        Get
            If _inventorAndAutocadDrawingsConditionList Is Nothing Then
                ' ListValidation is set to Any, so meeting either condition is enough. For
                ' example, a file with extension "idw" fails the "dwg" condition and passes on the
                ' "idw" condition alone.
                _inventorAndAutocadDrawingsConditionList = New ConditionList("Type: Inventor and Autocad Drawings") With {.ListValidation = Zalnomex.Common.Enums.AllOrAny.Any}
                Dim innerConditionList = New ObservableCollection(Of Condition) From {
                    New Condition With {.PropertyDefinition = "Extension".ToPropertyDefinition, .ValidationCondition = Enums.Condition.Contains, .Value = "dwg"},
                    New Condition With {.PropertyDefinition = "Extension".ToPropertyDefinition, .ValidationCondition = Enums.Condition.Contains, .Value = "idw"}
                }
                _inventorAndAutocadDrawingsConditionList.Conditions = innerConditionList
            End If

            Return _inventorAndAutocadDrawingsConditionList
        End Get
    End Property

    ''' <summary>
    ''' Cache for AutocadDwgConditionList; it is filled on first read and reused afterwards.
    ''' </summary>
    Private Shared Property _autocadDwgConditionList As ConditionList

    Public Shared ReadOnly Property AutocadDwgConditionList As ConditionList
        Get
            If _autocadDwgConditionList Is Nothing Then
                ' ListValidation is not set here, so how the extension and provider conditions
                ' combine depends on the ConditionList default, unlike the Any lists in this
                ' region.
                _autocadDwgConditionList = New ConditionList("Type: Autocad Drawings")
                Dim innerConditionList = New ObservableCollection(Of Condition) From {
                    New Condition() With {.PropertyDefinition = "Extension".ToPropertyDefinition, .ValidationCondition = Enums.Condition.Contains, .Value = "dwg"},
                    New Condition() With {.PropertyDefinition = "Provider".ToPropertyDefinition, .ValidationCondition = Enums.Condition.Contains, .Value = "Autocad"}
                }
                _autocadDwgConditionList.Conditions = innerConditionList
            End If

            Return _autocadDwgConditionList
        End Get
    End Property

    ''' <summary>
    ''' Cache for AutocadElectricalConditionList, built once and then shared.
    ''' </summary>
    Private Shared Property _autocadElectricalConditionList As ConditionList
    Public Shared ReadOnly Property AutocadElectricalConditionList As ConditionList
        Get
            If _autocadElectricalConditionList Is Nothing Then
                ' Holds one condition, so the list result depends only on whether the extension
                ' contains "wdp".
                _autocadElectricalConditionList = New ConditionList("Type: Autocad Electrical Project")
                Dim innerConditionList = New ObservableCollection(Of Condition) From {
                    New Condition() With {.PropertyDefinition = "Extension".ToPropertyDefinition, .ValidationCondition = Enums.Condition.Contains, .Value = "wdp"}
                }
                _autocadElectricalConditionList.Conditions = innerConditionList
            End If

            Return _autocadElectricalConditionList
        End Get
    End Property

    ''' <summary>
    ''' Cache for InventorDrawingsConditionList, built once and then shared.
    ''' </summary>
    Private Shared Property _inventorDrawingsConditionList As ConditionList
    Public Shared ReadOnly Property InventorDrawingsConditionList As ConditionList
        Get
            If _inventorDrawingsConditionList Is Nothing Then
                ' The extension value "dw" is shorter than a full extension. Both "dwg" and "idw"
                ' contain it as text, so the provider condition is what separates the matches,
                ' depending on how Contains compares.
                _inventorDrawingsConditionList = New ConditionList("Type: Inventor Drawings")
                Dim innerConditionList = New ObservableCollection(Of Condition) From {
                    New Condition() With {.PropertyDefinition = "Extension".ToPropertyDefinition, .ValidationCondition = Enums.Condition.Contains, .Value = "dw"},
                    New Condition() With {.PropertyDefinition = "Provider".ToPropertyDefinition, .ValidationCondition = Enums.Condition.Contains, .Value = "Inventor"}
                }
                _inventorDrawingsConditionList.Conditions = innerConditionList
            End If

            Return _inventorDrawingsConditionList
        End Get
    End Property

    ''' <summary>
    ''' Cache for InventorProviderConditionList, built once and then shared.
    ''' </summary>
    Private Shared Property _inventorProviderConditionList As ConditionList
    Public Shared ReadOnly Property InventorProviderConditionList As ConditionList
        Get
            If _inventorProviderConditionList Is Nothing Then
                _inventorProviderConditionList = New ConditionList("Provider: Inventor")
                Dim innerConditionList = New ObservableCollection(Of Condition) From {
                    New Condition() With {.PropertyDefinition = "Provider".ToPropertyDefinition, .ValidationCondition = Enums.Condition.Contains, .Value = "Inventor"}
                }
                _inventorProviderConditionList.Conditions = innerConditionList
            End If
            Return _inventorProviderConditionList
        End Get
    End Property

    ''' <summary>
    ''' Cache for AutocadProviderConditionList, built once and then shared.
    ''' </summary>
    Private Shared Property _autocadProviderConditionList As ConditionList

    Public Shared ReadOnly Property AutocadProviderConditionList As ConditionList
        Get
            If _autocadProviderConditionList Is Nothing Then
                ' The provider value here is "AutoCAD", while AutocadDwgConditionList uses
                ' "Autocad". Whether both match the same provider depends on how Contains handles
                ' letter case.
                _autocadProviderConditionList = New ConditionList("Provider: Autocad")
                Dim innerConditionList = New ObservableCollection(Of Condition) From {
                    New Condition() With {.PropertyDefinition = "Provider".ToPropertyDefinition, .ValidationCondition = Enums.Condition.Contains, .Value = "AutoCAD"}
                }
                _autocadProviderConditionList.Conditions = innerConditionList
            End If

            Return _autocadProviderConditionList
        End Get
    End Property

    ''' <summary>
    ''' Cache for InventorIdwsConditionList, built once and then shared.
    ''' </summary>
    Private Shared Property _inventorIdwsConditionList As ConditionList
    Public Shared ReadOnly Property InventorIdwsConditionList As ConditionList
        Get
            If _inventorIdwsConditionList Is Nothing Then
                _inventorIdwsConditionList = New ConditionList("Type: Inventor Drawings [idw]")
                Dim innerConditionList = New ObservableCollection(Of Condition) From {
                    New Condition() With {.PropertyDefinition = "Extension".ToPropertyDefinition, .ValidationCondition = Enums.Condition.Contains, .Value = "idw"}
                }
                _inventorIdwsConditionList.Conditions = innerConditionList
            End If

            Return _inventorIdwsConditionList
        End Get
    End Property

    ''' <summary>
    ''' Cache for DwgsConditionList; it is separate from _dwgConditionList even though both lists
    ''' hold the same single condition.
    ''' </summary>
    Private Shared Property _dwgsConditionList As ConditionList
    Public Shared ReadOnly Property DwgsConditionList As ConditionList
        Get
            If _dwgsConditionList Is Nothing Then
                ' Has the same display name and condition as DwgConditionList but is a different
                ' instance, so a change made through one property does not show up in the other.
                _dwgsConditionList = New ConditionList("Extension: dwg")
                Dim innerConditionList = New ObservableCollection(Of Condition) From {
                    New Condition() With {.PropertyDefinition = "Extension".ToPropertyDefinition, .ValidationCondition = Enums.Condition.Contains, .Value = "dwg"}
                }
                _dwgsConditionList.Conditions = innerConditionList
            End If
            Return _dwgsConditionList
        End Get
    End Property

    ''' <summary>
    ''' Cache for InventorModelsConditionList, built once and then shared.
    ''' </summary>
    Private Shared Property _inventorModelsConditionList As ConditionList
    Public Shared ReadOnly Property InventorModelsConditionList As ConditionList
        Get
            If _inventorModelsConditionList Is Nothing Then
                ' Any is needed because a single file has only one extension: "ipt" and "iam" can
                ' never both be contained in it, so requiring both conditions would match nothing.
                _inventorModelsConditionList = New ConditionList("Type: Inventor Models") With {.ListValidation = Zalnomex.Common.Enums.AllOrAny.Any}
                Dim innerConditionList = New ObservableCollection(Of Condition) From {
                    New Condition() With {.PropertyDefinition = "Extension".ToPropertyDefinition, .ValidationCondition = Enums.Condition.Contains, .Value = "ipt"},
                    New Condition() With {.PropertyDefinition = "Extension".ToPropertyDefinition, .ValidationCondition = Enums.Condition.Contains, .Value = "iam"}
                }
                _inventorModelsConditionList.Conditions = innerConditionList
            End If
            Return _inventorModelsConditionList
        End Get
    End Property

    ''' <summary>
    ''' Cache for InventorPartsConditionList, built once and then shared.
    ''' </summary>
    Private Shared Property _inventorPartsConditionList As ConditionList
    Public Shared ReadOnly Property InventorPartsConditionList As ConditionList
        Get
            If _inventorPartsConditionList Is Nothing Then
                _inventorPartsConditionList = New ConditionList("Type: Inventor Parts")
                Dim innerConditionList = New ObservableCollection(Of Condition) From {
                    New Condition() With {.PropertyDefinition = "Extension".ToPropertyDefinition, .ValidationCondition = Enums.Condition.Contains, .Value = "ipt"}
                }
                _inventorPartsConditionList.Conditions = innerConditionList
            End If
            Return _inventorPartsConditionList
        End Get
    End Property

    ''' <summary>
    ''' Cache for InventorAssembliesConditionList, built once and then shared.
    ''' </summary>
    Private Shared Property _inventorAssembliesConditionList As ConditionList
    Public Shared ReadOnly Property InventorAssembliesConditionList As ConditionList
        Get
            If _inventorAssembliesConditionList Is Nothing Then
                _inventorAssembliesConditionList = New ConditionList("Type: Inventor Assemblies")
                Dim innerConditionList = New ObservableCollection(Of Condition) From {
                    New Condition() With {.PropertyDefinition = "Extension".ToPropertyDefinition, .ValidationCondition = Enums.Condition.Contains, .Value = "iam"}
                }
                _inventorAssembliesConditionList.Conditions = innerConditionList
            End If
            Return _inventorAssembliesConditionList
        End Get
    End Property

    ''' <summary>
    ''' Cache for InventorPresentationsConditionList, built once and then shared.
    ''' </summary>
    Private Shared Property _inventorPresentationsConditionList As ConditionList
    Public Shared ReadOnly Property InventorPresentationsConditionList As ConditionList
        Get
            If _inventorPresentationsConditionList Is Nothing Then
                _inventorPresentationsConditionList = New ConditionList("Type: Inventor Presentations")
                Dim innerConditionList = New ObservableCollection(Of Condition) From {
                    New Condition() With {.PropertyDefinition = "Extension".ToPropertyDefinition, .ValidationCondition = Enums.Condition.Contains, .Value = "ipn"}
                }
                _inventorPresentationsConditionList.Conditions = innerConditionList
            End If
            Return _inventorPresentationsConditionList
        End Get
    End Property

    ''' <summary>
    ''' Cache for InventorFilesConditionList, built once and then shared.
    ''' </summary>
    Private Shared Property _inventorFilesConditionList As ConditionList
    Public Shared ReadOnly Property InventorFilesConditionList As ConditionList
        Get
            If _inventorFilesConditionList Is Nothing Then
                ' Any is needed here for the same reason as for models: one file matches at most
                ' one of the four extensions, for example "iam" passes only the second condition.
                _inventorFilesConditionList = New ConditionList("Type: Inventor") With {.ListValidation = Zalnomex.Common.Enums.AllOrAny.Any}
                Dim innerConditionList = New ObservableCollection(Of Condition)
                ' One PropDef is looked up once and shared by all four conditions, instead of
                ' calling ToPropertyDefinition once per condition as the other lists do.
                Dim extensionPropertyDefinition As PropDef = "Extension".ToPropertyDefinition
                innerConditionList.Add(New Condition() With {.PropertyDefinition = extensionPropertyDefinition, .ValidationCondition = Enums.Condition.Contains, .Value = "ipt"})
                innerConditionList.Add(New Condition() With {.PropertyDefinition = extensionPropertyDefinition, .ValidationCondition = Enums.Condition.Contains, .Value = "iam"})
                innerConditionList.Add(New Condition() With {.PropertyDefinition = extensionPropertyDefinition, .ValidationCondition = Enums.Condition.Contains, .Value = "ipn"})
                innerConditionList.Add(New Condition() With {.PropertyDefinition = extensionPropertyDefinition, .ValidationCondition = Enums.Condition.Contains, .Value = "idw"})
                _inventorFilesConditionList.Conditions = innerConditionList
            End If

            Return _inventorFilesConditionList
        End Get
    End Property

    ''' <summary>
    ''' Cache for DwgConditionList; it is independent of _dwgsConditionList.
    ''' </summary>
    Private Shared Property _dwgConditionList As ConditionList
    Public Shared ReadOnly Property DwgConditionList As ConditionList
        Get
            If _dwgConditionList Is Nothing Then
                _dwgConditionList = New ConditionList("Extension: dwg")
                Dim innerConditionList = New ObservableCollection(Of Condition) From {
                    New Condition() With {.PropertyDefinition = "Extension".ToPropertyDefinition, .ValidationCondition = Enums.Condition.Contains, .Value = "dwg"}
                }
                _dwgConditionList.Conditions = innerConditionList
            End If
            Return _dwgConditionList
        End Get
    End Property

    ''' <summary>
    ''' Cache for IdwConditionList, built once and then shared.
    ''' </summary>
    Private Shared Property _idwConditionList As ConditionList
    Public Shared ReadOnly Property IdwConditionList As ConditionList
        Get
            If _idwConditionList Is Nothing Then
                _idwConditionList = New ConditionList("Extension: idw")
                Dim innerConditionList = New ObservableCollection(Of Condition) From {
                    New Condition() With {.PropertyDefinition = "Extension".ToPropertyDefinition, .ValidationCondition = Enums.Condition.Contains, .Value = "idw"}
                }
                _idwConditionList.Conditions = innerConditionList
            End If
            Return _idwConditionList
        End Get
    End Property

    ''' <summary>
    ''' Cache for OnlyFilesConditionList, built once and then shared.
    ''' </summary>
    Private Shared Property _onlyFilesConditionList As ConditionList
    Public Shared ReadOnly Property OnlyFilesConditionList As ConditionList
        Get
            If _onlyFilesConditionList Is Nothing Then
                ' Marks an entity as a file only by checking that its Extension property is not
                ' empty; no value is set because IsNotEmpty needs none.
                _onlyFilesConditionList = New ConditionList("Type: Files")
                Dim innerConditionList = New ObservableCollection(Of Condition) From {
                    New Condition() With {.PropertyDefinition = "Extension".ToPropertyDefinition, .ValidationCondition = Enums.Condition.IsNotEmpty}
                }
                _onlyFilesConditionList.Conditions = innerConditionList
            End If
            Return _onlyFilesConditionList
        End Get
    End Property

    ''' <summary>
    ''' Cache for OnlyItemsConditionList, built once and then shared.
    ''' </summary>
    Private Shared Property _onlyItemsConditionList As ConditionList
    Public Shared ReadOnly Property OnlyItemsConditionList As ConditionList
        Get
            If _onlyItemsConditionList Is Nothing Then
                ' Identifies items by a non-empty Number property, following the same
                ' presence-check pattern as the file list.
                _onlyItemsConditionList = New ConditionList("Type: Items")
                Dim innerConditionList = New ObservableCollection(Of Condition) From {
                    New Condition() With {.PropertyDefinition = "Number".ToPropertyDefinition, .ValidationCondition = Enums.Condition.IsNotEmpty}
                }
                _onlyItemsConditionList.Conditions = innerConditionList
            End If
            Return _onlyItemsConditionList
        End Get
    End Property

    ''' <summary>
    ''' Cache for OnlyCustomObjectsConditionList, built once and then shared.
    ''' </summary>
    Private Shared Property _onlyCustomObjectsConditionList As ConditionList
    Public Shared ReadOnly Property OnlyCustomObjectsConditionList As ConditionList
        Get
            If _onlyCustomObjectsConditionList Is Nothing Then
                ' Identifies custom objects by a non-empty CustomEntityName property.
                _onlyCustomObjectsConditionList = New ConditionList("Type: Custom Objects")
                Dim innerConditionList = New ObservableCollection(Of Condition) From {
                    New Condition() With {.PropertyDefinition = "CustomEntityName".ToPropertyDefinition, .ValidationCondition = Enums.Condition.IsNotEmpty}
                }
                _onlyCustomObjectsConditionList.Conditions = innerConditionList
            End If
            Return _onlyCustomObjectsConditionList
        End Get
    End Property

    ''' <summary>
    ''' Cache for OnlyChangeOrdersConditionList, built once and then shared.
    ''' </summary>
    Private Shared Property _onlyChangeOrdersConditionList As ConditionList
    Public Shared ReadOnly Property OnlyChangeOrdersConditionList As ConditionList
        Get
            If _onlyChangeOrdersConditionList Is Nothing Then
                ' Identifies change orders by a non-empty ApproveDeadline property.
                _onlyChangeOrdersConditionList = New ConditionList("Type: Change Orders")
                Dim innerConditionList = New ObservableCollection(Of Condition) From {
                    New Condition() With {.PropertyDefinition = "ApproveDeadline".ToPropertyDefinition, .ValidationCondition = Enums.Condition.IsNotEmpty}
                }
                _onlyChangeOrdersConditionList.Conditions = innerConditionList
            End If
            Return _onlyChangeOrdersConditionList
        End Get
    End Property

    ''' <summary>
    ''' Per-state cache keyed by the exact stateName text passed to StateConditionList; each key
    ''' holds the one list built for that name.
    ''' </summary>
    Private Shared Property _stateConditionList As Dictionary(Of String, ConditionList)
    ''' <summary>
    ''' Builds a list on the first request for a state name and returns the cached list afterwards.
    ''' For example, "Released" gives a list named "State: Released" with a single Is condition on
    ''' the State property.
    ''' </summary>
    Public Shared ReadOnly Property StateConditionList(stateName As String) As ConditionList
        Get
            If Not _stateConditionList.ContainsKey(stateName) Then
                Dim returnConditionList = New ConditionList("State: " & stateName)
                Dim innerConditionList = New ObservableCollection(Of Condition) From {
                    New Condition() With {.PropertyDefinition = "State".ToPropertyDefinition, .ValidationCondition = Enums.Condition.Is, .Value = stateName}
                }
                returnConditionList.Conditions = innerConditionList
                ' The ContainsKey check above ensures that Add never meets an existing key, so
                ' repeated reads with the same name do not throw.
                _stateConditionList.Add(stateName, returnConditionList)
            End If

            Return _stateConditionList(stateName)
        End Get
    End Property

    ''' <summary>
    ''' Per-state cache for StateHistoricalConditionList, kept apart from _stateConditionList so the
    ''' same state name can have both a current and a historical list.
    ''' </summary>
    Private Shared Property _stateHistoricalConditionList As Dictionary(Of String, ConditionList)
    ''' <summary>
    ''' Works like StateConditionList but tests the "State(Ver)" property. For example, "Released"
    ''' gives "State Historical: Released".
    ''' </summary>
    Public Shared ReadOnly Property StateHistoricalConditionList(stateName As String) As ConditionList
        Get
            If Not _stateHistoricalConditionList.ContainsKey(stateName) Then
                Dim returnConditionList = New ConditionList("State Historical: " & stateName)
                Dim innerConditionList = New ObservableCollection(Of Condition) From {
                    New Condition() With {.PropertyDefinition = "State(Ver)".ToPropertyDefinition, .ValidationCondition = Enums.Condition.Is, .Value = stateName}
                }
                returnConditionList.Conditions = innerConditionList
                ' The entry is stored only when missing, so later calls with this stateName return
                ' the same instance.
                _stateHistoricalConditionList.Add(stateName, returnConditionList)
            End If

            Return _stateHistoricalConditionList(stateName)
        End Get
    End Property

#End Region

#Region "Category Condition List"


#End Region

End Class
End Namespace
