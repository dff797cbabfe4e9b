' Declares the delegate signatures through which ConfigurationService gives a handler a
' configuration and gets back controls, a converted configuration or a new one through ByRef
' arguments.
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
        ''' The handler fills returnControls, and because the list is passed ByRef it may also
        ''' replace it with a new list.
        ''' </summary>
        Public Delegate Sub OnToCommonConfigurationControlsEventHandler(ByVal configuration As Object, ByRef returnControls As List(Of Object))
        Public Delegate Sub OnToCommonConfigurationEventHandler(ByVal configuration As Object, ByVal jsonData As Object, ByRef returnConfiguration As Object)
        ''' <summary>
        ''' Given only a name, the handler assigns the configuration it creates to
        ''' returnNewConfiguration.
        ''' </summary>
        Public Delegate Sub OnToNewCommonConfigurationEventHandler(ByVal configurationName As String, ByRef returnNewConfiguration As Object)

#End Region

    End Class

End Namespace
