' Builds and caches condition lists, each holding one Condition that compares a property such as
' CategoryName, Extension or Classification with a fixed value. Lists with a fixed value are built
' on first read of their shared property and kept in a Private Shared backing property. Category
' and extension lists are cached per key in shared dictionaries. GetNewConditionListsList gathers
' clones of these and of other condition list members such as AutocadDwgConditionList, filters
' some by the edition and product version that VaultService reports, adds per-state,
' per-entity-name and per-attachment-type lists, and returns the result sorted by list name.
Imports System.Collections.ObjectModel
Imports Autodesk.Connectivity.Explorer.ExtensibilityTools
Imports Autodesk.Connectivity.WebServices
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services.VaultExplorer
Imports Zalnomex.Common.Vault.Utils

Namespace Services
Partial Public Class ConfigurationService
    Inherits Global.Zalnomex.Common.Services.ConfigurationService

#Region "CONTEXT MENU CONDITION LISTS"

    ''' <summary>
    ''' Cache of category lists keyed by the category name passed to CategoryConditionList. The
    ''' getter calls ContainsKey on it without a Nothing check, so a dictionary must already be
    ''' assigned here before the first read.
    ''' </summary>
    Private Shared Property _categoryConditionList As Dictionary(Of String, ConditionList)

    ''' <summary>
    ''' Parameterized read-only property that builds a list on first use and returns the cached one
    ''' afterwards. For example, CategoryConditionList("Engineering") creates "Category:
    ''' Engineering" with CategoryName Is "Engineering", and a second call with "Engineering"
    ''' returns that same object.
    ''' </summary>
    Public Shared ReadOnly Property CategoryConditionList(categoryName As String) As ConditionList
        Get
            ' Checking the key first means Add below runs only for a name not yet stored, so a
            ' repeated name reuses its entry instead of adding it again.
            If Not _categoryConditionList.ContainsKey(categoryName) Then
                Dim newConditionList As New ConditionList("Category: " + categoryName)
                Dim newConditions As New ObservableCollection(Of Condition)
                ' Uses Is on the category name, while the extension and classification lists in
                ' this file use Contains.
                newConditions.Add(New Condition With {
                    .PropertyDefinition = "CategoryName".ToPropertyDefinition,
                    .ValidationCondition = Enums.Condition.Is,
                    .Value = categoryName
                })

                ' The new collection holds exactly one condition, and it replaces whatever
                ' Conditions the constructor may have set.
                newConditionList.Conditions = newConditions
                _categoryConditionList.Add(categoryName, newConditionList)
            End If
            ' Returns the shared cached instance, so every caller gets the same object;
            ' GetNewConditionListsList adds Clone results rather than this instance.
            Return _categoryConditionList(categoryName)
        End Get
    End Property



    ''' <summary>
    ''' Cache of extension lists keyed by the extension text; like the category cache, it must hold
    ''' a dictionary before ExtensionConditionList is first read.
    ''' </summary>
    Private Shared Property _extensionConditionList As Dictionary(Of String, ConditionList)

    ''' <summary>
    ''' Example: ExtensionConditionList("pdf") creates a list named "Extension: pdf" whose single
    ''' condition is Extension Contains "pdf", stores it under "pdf", and returns it; later calls
    ''' with "pdf" return the stored list.
    ''' </summary>
    Public Shared ReadOnly Property ExtensionConditionList(attachmentExtension As String) As ConditionList
        Get
            ' GetNewConditionListsList passes enum member names from AttachmentType as keys, so
            ' each of those names gets one cached entry here.
            If Not _extensionConditionList.ContainsKey(attachmentExtension) Then
                Dim newConditionList As New ConditionList("Extension: " + attachmentExtension)
                Dim newConditions As New ObservableCollection(Of Condition)
                newConditions.Add(New Condition With {
                    .PropertyDefinition = "Extension".ToPropertyDefinition,
                    .ValidationCondition = Enums.Condition.Contains,
                    .Value = attachmentExtension
                })

                newConditionList.Conditions = newConditions
                _extensionConditionList.Add(attachmentExtension, newConditionList)
            End If
            Return _extensionConditionList(attachmentExtension)
        End Get
    End Property

    ''' <summary>
    ''' Backing store for the Word list; Nothing means it has not been built yet.
    ''' </summary>
    Private Shared Property _wordDocumentsConditionList As ConditionList
    ''' <summary>
    ''' Built on first read with Extension Contains "doc", then returned unchanged on every later
    ''' read.
    ''' </summary>
    Public Shared ReadOnly Property WordDocumentsConditionList As ConditionList
        Get
            If (_wordDocumentsConditionList Is Nothing) Then
                ' The field is assigned before its Conditions are filled in, and once it is not
                ' Nothing, later reads skip this block and return it directly.
                _wordDocumentsConditionList = New ConditionList("Type: Word")
                Dim newConditions As New ObservableCollection(Of Condition)
                newConditions.Add(New Condition With {
                    .PropertyDefinition = "Extension".ToPropertyDefinition,
                    .ValidationCondition = Enums.Condition.Contains,
                    .Value = "doc"
                })
                ' Sets the one-condition collection on the cached list; this runs only on the
                ' first read.
                _wordDocumentsConditionList.Conditions = newConditions
            End If

            Return _wordDocumentsConditionList
        End Get
    End Property

    Private Shared Property _excelDocumentsConditionList As ConditionList

    ''' <summary>
    ''' Same lazy pattern as the Word list, with Extension Contains "xls" and the name "Type:
    ''' Excel".
    ''' </summary>
    Public Shared ReadOnly Property ExcelDocumentsConditionList As ConditionList
        Get
            If (_excelDocumentsConditionList Is Nothing) Then
                _excelDocumentsConditionList = New ConditionList("Type: Excel")
                Dim newConditions As New ObservableCollection(Of Condition)
                newConditions.Add(New Condition With {
                    .PropertyDefinition = "Extension".ToPropertyDefinition,
                    .ValidationCondition = Enums.Condition.Contains,
                    .Value = "xls"
                })
                _excelDocumentsConditionList.Conditions = newConditions
            End If

            Return _excelDocumentsConditionList
        End Get
    End Property

    Private Shared Property _visioDocumentsConditionList As ConditionList

    ''' <summary>
    ''' Same lazy pattern, with Extension Contains "vsd" and the name "Type: Visio".
    ''' </summary>
    Public Shared ReadOnly Property VisioDocumentsConditionList As ConditionList
        Get
            If (_visioDocumentsConditionList Is Nothing) Then
                _visioDocumentsConditionList = New ConditionList("Type: Visio")
                Dim newConditions As New ObservableCollection(Of Condition)
                newConditions.Add(New Condition With {
                    .PropertyDefinition = "Extension".ToPropertyDefinition,
                    .ValidationCondition = Enums.Condition.Contains,
                    .Value = "vsd"
                })

                _visioDocumentsConditionList.Conditions = newConditions
            End If

            Return _visioDocumentsConditionList
        End Get
    End Property

    Private Shared Property _powerpointDocumentsConditionList As ConditionList

    ''' <summary>
    ''' Same lazy pattern, with Extension Contains "ppt" and the name "Type: Powerpoint".
    ''' </summary>
    Public Shared ReadOnly Property PowerpointDocumentsConditionList As ConditionList
        Get
            If (_powerpointDocumentsConditionList Is Nothing) Then
                _powerpointDocumentsConditionList = New ConditionList("Type: Powerpoint")
                Dim newConditions As New ObservableCollection(Of Condition)
                newConditions.Add(New Condition With {
                    .PropertyDefinition = "Extension".ToPropertyDefinition,
                    .ValidationCondition = Enums.Condition.Contains,
                    .Value = "ppt"
                })
                _powerpointDocumentsConditionList.Conditions = newConditions
            End If

            Return _powerpointDocumentsConditionList
        End Get
    End Property

    Private Shared Property _solidworksPartsConditionList As ConditionList
    ''' <summary>
    ''' Same lazy pattern, with Extension Contains "sldprt"; the assembly and drawing lists below
    ''' differ only in value and name.
    ''' </summary>
    Public Shared ReadOnly Property SolidworksPartsConditionList As ConditionList
        Get
            If (_solidworksPartsConditionList Is Nothing) Then
                _solidworksPartsConditionList = New ConditionList("Type: Solidworks Parts")
                Dim newConditions As New ObservableCollection(Of Condition)
                newConditions.Add(New Condition With {
                    .PropertyDefinition = "Extension".ToPropertyDefinition,
                    .ValidationCondition = Enums.Condition.Contains,
                    .Value = "sldprt"
                })

                _solidworksPartsConditionList.Conditions = newConditions
            End If
            Return _solidworksPartsConditionList
        End Get
    End Property


    Private Shared Property _solidworksAssembliesConditionList As ConditionList
    ''' <summary>
    ''' Lazy list for Extension Contains "sldasm", named "Type: Solidworks Assemblies".
    ''' </summary>
    Public Shared ReadOnly Property SolidworksAssembliesConditionList As ConditionList
        Get
            If (_solidworksAssembliesConditionList Is Nothing) Then
                _solidworksAssembliesConditionList = New ConditionList("Type: Solidworks Assemblies")
                Dim newConditions As New ObservableCollection(Of Condition)
                newConditions.Add(New Condition With {
                    .PropertyDefinition = "Extension".ToPropertyDefinition,
                    .ValidationCondition = Enums.Condition.Contains,
                    .Value = "sldasm"
                })

                _solidworksAssembliesConditionList.Conditions = newConditions
            End If
            Return _solidworksAssembliesConditionList
        End Get
    End Property


    Private Shared Property _solidworksDrawingsConditionList As ConditionList
    ''' <summary>
    ''' Lazy list for Extension Contains "slddrw", named "Type: Solidworks Drawings".
    ''' </summary>
    Public Shared ReadOnly Property SolidworksDrawingsConditionList As ConditionList
        Get
            If (_solidworksDrawingsConditionList Is Nothing) Then
                _solidworksDrawingsConditionList = New ConditionList("Type: Solidworks Drawings")
                Dim newConditions As New ObservableCollection(Of Condition)
                newConditions.Add(New Condition With {
                    .PropertyDefinition = "Extension".ToPropertyDefinition,
                    .ValidationCondition = Enums.Condition.Contains,
                    .Value = "slddrw"
                })

                _solidworksDrawingsConditionList.Conditions = newConditions
            End If
            Return _solidworksDrawingsConditionList
        End Get
    End Property

    Private Shared Property _fileClassificationDesignRepresentationConditionList As ConditionList

    ''' <summary>
    ''' The classification lists from here on test the Classification property with Contains against
    ''' a label text, and otherwise follow the same build-once pattern as the type lists.
    ''' </summary>
    Public Shared ReadOnly Property FileClassificationDesignRepresentationConditionList As ConditionList
        Get
            If (_fileClassificationDesignRepresentationConditionList Is Nothing) Then
                _fileClassificationDesignRepresentationConditionList = New ConditionList("Classification: Design Representation")
                Dim newConditions As New ObservableCollection(Of Condition)
                newConditions.Add(New Condition With {
                    .PropertyDefinition = "Classification".ToPropertyDefinition,
                    .ValidationCondition = Enums.Condition.Contains,
                    .Value = "Design Representation"
                })

                _fileClassificationDesignRepresentationConditionList.Conditions = newConditions
            End If

            Return _fileClassificationDesignRepresentationConditionList
        End Get
    End Property

    Private Shared Property _fileClassificationConfigurationFactoryConditionList As ConditionList
    ''' <summary>
    ''' Lazy list for Classification Contains "Configuration Factory".
    ''' </summary>
    Public Shared ReadOnly Property FileClassificationConfigurationFactoryConditionList As ConditionList
        Get
            If (_fileClassificationConfigurationFactoryConditionList Is Nothing) Then
                _fileClassificationConfigurationFactoryConditionList = New ConditionList("Classification: Configuration Factory")
                Dim newConditions As New ObservableCollection(Of Condition)
                newConditions.Add(New Condition With {
                    .PropertyDefinition = "Classification".ToPropertyDefinition,
                    .ValidationCondition = Enums.Condition.Contains,
                    .Value = "Configuration Factory"
                })

                _fileClassificationConfigurationFactoryConditionList.Conditions = newConditions
            End If

            Return _fileClassificationConfigurationFactoryConditionList
        End Get
    End Property

    Private Shared Property _fileClassificationConfigurationMemberConditionList As ConditionList
    ''' <summary>
    ''' Lazy list for Classification Contains "Configuration Member".
    ''' </summary>
    Public Shared ReadOnly Property FileClassificationConfigurationMemberConditionList As ConditionList
        Get
            If (_fileClassificationConfigurationMemberConditionList Is Nothing) Then
                _fileClassificationConfigurationMemberConditionList = New ConditionList("Classification: Configuration Member")
                Dim newConditions As New ObservableCollection(Of Condition)
                newConditions.Add(New Condition With {
                    .PropertyDefinition = "Classification".ToPropertyDefinition,
                    .ValidationCondition = Enums.Condition.Contains,
                    .Value = "Configuration Member"
                })

                _fileClassificationConfigurationMemberConditionList.Conditions = newConditions
            End If

            Return _fileClassificationConfigurationMemberConditionList
        End Get
    End Property

    Private Shared Property _fileClassificationDesignDocumentConditionList As ConditionList
    ''' <summary>
    ''' Lazy list for Classification Contains "Design Document".
    ''' </summary>
    Public Shared ReadOnly Property FileClassificationDesignDocumentConditionList As ConditionList
        Get
            If (_fileClassificationDesignDocumentConditionList Is Nothing) Then
                _fileClassificationDesignDocumentConditionList = New ConditionList("Classification: Design Document")
                Dim newConditions As New ObservableCollection(Of Condition)
                newConditions.Add(New Condition With {
                    .PropertyDefinition = "Classification".ToPropertyDefinition,
                    .ValidationCondition = Enums.Condition.Contains,
                    .Value = "Design Document"
                })

                _fileClassificationDesignDocumentConditionList.Conditions = newConditions
            End If

            Return _fileClassificationDesignDocumentConditionList
        End Get
    End Property

    Private Shared Property _fileClassificationDesignPresentationConditionList As ConditionList
    ''' <summary>
    ''' Lazy list for Classification Contains "Design Presentation"; GetNewConditionListsList adds
    ''' it only for a product version of 2020 or later.
    ''' </summary>
    Public Shared ReadOnly Property FileClassificationDesignPresentationConditionList As ConditionList
        Get
            If (_fileClassificationDesignPresentationConditionList Is Nothing) Then
                _fileClassificationDesignPresentationConditionList = New ConditionList("Classification: Design Presentation")
                Dim newConditions As New ObservableCollection(Of Condition)
                newConditions.Add(New Condition With {
                    .PropertyDefinition = "Classification".ToPropertyDefinition,
                    .ValidationCondition = Enums.Condition.Contains,
                    .Value = "Design Presentation"
                })

                _fileClassificationDesignPresentationConditionList.Conditions = newConditions
            End If

            Return _fileClassificationDesignPresentationConditionList
        End Get
    End Property
    Private Shared Property _fileClassificationDesignSubstituteConditionList As ConditionList
    ''' <summary>
    ''' Lazy list for Classification Contains "Design Substitute".
    ''' </summary>
    Public Shared ReadOnly Property FileClassificationDesignSubstituteConditionList As ConditionList
        Get
            If (_fileClassificationDesignSubstituteConditionList Is Nothing) Then
                _fileClassificationDesignSubstituteConditionList = New ConditionList("Classification: Design Substitute")
                Dim newConditions As New ObservableCollection(Of Condition)
                newConditions.Add(New Condition With {
                    .PropertyDefinition = "Classification".ToPropertyDefinition,
                    .ValidationCondition = Enums.Condition.Contains,
                    .Value = "Design Substitute"
                })

                _fileClassificationDesignSubstituteConditionList.Conditions = newConditions
            End If

            Return _fileClassificationDesignSubstituteConditionList
        End Get
    End Property
    Private Shared Property _fileClassificationDesignVisualizationConditionList As ConditionList
    ''' <summary>
    ''' Lazy list for Classification Contains "Design Visualization".
    ''' </summary>
    Public Shared ReadOnly Property FileClassificationDesignVisualizationConditionList As ConditionList
        Get
            If (_fileClassificationDesignVisualizationConditionList Is Nothing) Then
                _fileClassificationDesignVisualizationConditionList = New ConditionList("Classification: Design Visualization")
                Dim newConditions As New ObservableCollection(Of Condition)
                newConditions.Add(New Condition With {
                    .PropertyDefinition = "Classification".ToPropertyDefinition,
                    .ValidationCondition = Enums.Condition.Contains,
                    .Value = "Design Visualization"
                })

                _fileClassificationDesignVisualizationConditionList.Conditions = newConditions
            End If

            Return _fileClassificationDesignVisualizationConditionList
        End Get
    End Property
    Private Shared Property _fileClassificationElectricalProjectConditionList As ConditionList
    ''' <summary>
    ''' Lazy list for Classification Contains "Electrical Project".
    ''' </summary>
    Public Shared ReadOnly Property FileClassificationElectricalProjectConditionList As ConditionList
        Get
            If (_fileClassificationElectricalProjectConditionList Is Nothing) Then
                _fileClassificationElectricalProjectConditionList = New ConditionList("Classification: Electrical Project")
                Dim newConditions As New ObservableCollection(Of Condition)
                newConditions.Add(New Condition With {
                    .PropertyDefinition = "Classification".ToPropertyDefinition,
                    .ValidationCondition = Enums.Condition.Contains,
                    .Value = "Electrical Project"
                })

                _fileClassificationElectricalProjectConditionList.Conditions = newConditions
            End If

            Return _fileClassificationElectricalProjectConditionList
        End Get
    End Property
    Private Shared Property _fileClassificationNoneConditionList As ConditionList
    ''' <summary>
    ''' Lazy list for Classification Contains the text "None".
    ''' </summary>
    Public Shared ReadOnly Property FileClassificationNoneConditionList As ConditionList
        Get
            If (_fileClassificationNoneConditionList Is Nothing) Then
                _fileClassificationNoneConditionList = New ConditionList("Classification: None")
                Dim newConditions As New ObservableCollection(Of Condition)
                newConditions.Add(New Condition With {
                    .PropertyDefinition = "Classification".ToPropertyDefinition,
                    .ValidationCondition = Enums.Condition.Contains,
                    .Value = "None"
                })

                _fileClassificationNoneConditionList.Conditions = newConditions
            End If

            Return _fileClassificationNoneConditionList
        End Get
    End Property

    ''' <summary>
    ''' Returns a new list on each call, filled with Clone results of the cached lists, so the
    ''' caller receives what Clone returns rather than the shared instances. Entries depend on
    ''' IsProfessional, ProductVersion, the lifecycle definitions and the AttachmentType names at
    ''' the time of the call.
    ''' </summary>
    Public Shared Function GetNewConditionListsList() As List(Of ConditionList)
        Dim result As New List(Of ConditionList)

        ' Tool-specific type lists are added first, but insertion order does not matter because
        ' the result is sorted by name before it is returned.
        result.Add(AutocadDwgConditionList.Clone)
        result.Add(AutocadElectricalConditionList.Clone)
        result.Add(AutocadProviderConditionList.Clone)
        result.Add(InventorDrawingsConditionList.Clone)
        result.Add(InventorModelsConditionList.Clone)
        result.Add(InventorAssembliesConditionList.Clone)
        result.Add(InventorPartsConditionList.Clone)
        result.Add(SolidworksDrawingsConditionList.Clone)
        result.Add(SolidworksAssembliesConditionList.Clone)
        result.Add(SolidworksPartsConditionList.Clone)
        result.Add(InventorFilesConditionList.Clone)
        result.Add(InventorProviderConditionList.Clone)
        result.Add(OnlyFilesConditionList.Clone)

        ' Items, custom objects and change orders lists are added only when VaultService reports a
        ' professional edition.
        If (VaultService.Instance.IsProfessional) Then
            result.Add(OnlyItemsConditionList.Clone)
            result.Add(OnlyCustomObjectsConditionList.Clone)
            result.Add(OnlyChangeOrdersConditionList.Clone)
        End If

        ' Of the office document lists in this file, only Word and Excel are added here.
        result.Add(WordDocumentsConditionList.Clone)
        result.Add(ExcelDocumentsConditionList.Clone)


        result.Add(FileClassificationDesignRepresentationConditionList.Clone)
        result.Add(FileClassificationConfigurationFactoryConditionList.Clone)
        result.Add(FileClassificationConfigurationMemberConditionList.Clone)
        result.Add(FileClassificationDesignDocumentConditionList.Clone)
        ' The Design Presentation classification list is included only when ProductVersion is 2020
        ' or higher; every other classification list is added unconditionally.
        If VaultService.Instance.ProductVersion >= 2020 Then result.Add(FileClassificationDesignPresentationConditionList.Clone)
        result.Add(FileClassificationDesignSubstituteConditionList.Clone)
        result.Add(FileClassificationDesignVisualizationConditionList.Clone)
        result.Add(FileClassificationElectricalProjectConditionList.Clone)
        result.Add(FileClassificationNoneConditionList.Clone)

        ' Flattens the display names of every state in every lifecycle definition into one list. A
        ' display name that occurs in two definitions appears twice, so the two ForEach calls
        ' below add a clone for each occurrence.
        Dim availableCycleStates = Services.VaultExplorer.VaultService.Instance.LifeCycleDefinitions.SelectMany(Function(x) x.StateArray.Select(Function(x2) x2.DispName)).ToList()

        ' Each state name yields two entries, one from StateConditionList and one from
        ' NotStateConditionList. For example, three state names add six lists in total.
        availableCycleStates.ForEach(Sub(stateName) result.Add(StateConditionList(stateName).Clone))
        availableCycleStates.ForEach(Sub(stateName) result.Add(NotStateConditionList(stateName).Clone))

        ' FILE and FLDR are always present; ITEM and CUSTENT are added only for a professional
        ' edition.
        Dim availableEntityTypes = New List(Of String) From {
            "FILE",
            "FLDR"
        }

        If VaultService.Instance.IsProfessional Then
            availableEntityTypes.Add("ITEM")
            availableEntityTypes.Add("CUSTENT")
        End If

        ' SelectMany expands each entity type code through EntityNameMapping into zero or more
        ' names. Each resulting name gets one exclude list here and one include list on the next
        ' line.
        availableEntityTypes.SelectMany(Function(x) x.EntityNameMapping).ToList.ForEach(Sub(entityName) result.Add(ExcludeCreateCategoryConditionList(entityName).Clone))
        availableEntityTypes.SelectMany(Function(x) x.EntityNameMapping).ToList.ForEach(Sub(entityName) result.Add(IncludeCreateCategoryConditionList(entityName).Clone))
        ' Iterates over the member names of AttachmentType, so every enum member adds exactly one
        ' extension list, built or reused through the ExtensionConditionList cache.
        For Each attachmentExtension In [Enum].GetNames(GetType(Enums.AttachmentType))
            result.Add(ExtensionConditionList(attachmentExtension).Clone)
        Next

        ' Sorting by Name fixes the final order regardless of insertion order. For example, "Type:
        ' Excel" is added after "Type: Word" but ends up before it, and every "Classification:
        ' ..." entry comes before every "Type: ..." entry.
        Return result.OrderBy(Function(x) x.Name).ToList
    End Function
#End Region 'CONTEXT MENU CONDITION LISTS


End Class
End Namespace
