Imports Newtonsoft.Json
Imports Newtonsoft.Json.Serialization


Imports Autodesk.Connectivity.WebServices
Imports Autodesk.Connectivity.WebServicesTools
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Services

Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services.VaultExplorer

Namespace Services

    Partial Public Class ConfigurationService
        Inherits Common.Services.ConfigurationService

#Region "Public event delegates"

        ''' <summary>
        ''' ByRef lets a handler replace the caller's list outright as well as add to it. A handler
        ''' that assigns Nothing leaves the caller holding Nothing.
        ''' </summary>
        Public Delegate Sub OnGetJobsListEventHandler(ByRef returList As List(Of JobBase))
        Public Delegate Sub OnGetJobsScheduledListEventHandler(ByRef returList As List(Of JobScheduledBase))
        Public Delegate Sub OnGetQuickNewsListEventHandler(ByRef returList As List(Of QuickNewBase))
        Public Delegate Sub OnGetQuickProjectsListEventHandler(ByRef returList As List(Of QuickProjectBase))
        Public Delegate Sub OnGetQuickProcessesListEventHandler(ByRef returList As List(Of QuickProcessBase))
        Public Delegate Sub OnGetSynchronizationsListEventHandler(ByRef returList As List(Of SynchronizationBase))
        Public Delegate Sub OnGetNamingSchemeItemsListEventHandler(ByRef returList As List(Of NamingSchemeItemBase))
        Public Delegate Sub OnGetPathSchemeItemsListEventHandler(ByRef returList As List(Of PathSchemeItemBase))
        Public Delegate Sub OnGetAttachmentCollectorsListEventHandler(ByRef returList As List(Of AttachmentCollectorBase))
        Public Delegate Sub OnGetAttachmentValidateListEventHandler(ByRef returList As List(Of AttachmentValidatorBase))
        Public Delegate Sub OnGetLifeCycleChangeActionsListEventHandler(ByRef returList As List(Of LifeCycleChangeActionBase))
        Public Delegate Sub OnGetUsesFiltersListEventHandler(ByRef returList As List(Of UsesFilterBase))
        ''' <summary>
        ''' The configuration is passed ByVal, so handlers return their controls only through
        ''' returnControls.
        ''' </summary>
        Public Delegate Sub OnToCommonConfigurationControlsEventHandler(ByVal configuration As Object, ByRef returnControls As List(Of Object))
        ''' <summary>
        ''' jsonData is typed Object, so each handler must cast it to the shape it expects and write
        ''' its result to returnConfiguration.
        ''' </summary>
        Public Delegate Sub OnToCommonConfigurationEventHandler(ByVal configuration As Object, ByVal jsonData As Object, ByRef returnConfiguration As Object)
        ''' <summary>
        ''' A handler that does not recognise configurationName should leave returnNewConfiguration
        ''' untouched, so that another handler can supply it.
        ''' </summary>
        Public Delegate Sub OnToNewCommonConfigurationEventHandler(ByVal configurationName As String, ByRef returnNewConfiguration As Object)

#End Region

    End Class

End Namespace
