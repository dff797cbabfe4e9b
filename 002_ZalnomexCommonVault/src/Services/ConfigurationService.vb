' Holds the shared, process-wide configuration for the vault layer: fixed paths, DWG and DXF
' export option text, and a storage key, all as settable shared properties. Two values are loaded
' lazily on first read and then cached in private shared backing properties. The view-styles path
' is built from the current vault connection, and the scheduled-jobs list is read from vault
' storage under JobsScheduledConfigurationVaultStorageKey. The shared constructor creates the
' condition-list dictionaries before any shared member is used, and the shared events are declared
' for subscribers.
Imports System.Collections.ObjectModel
Imports System.IO
Imports Zalnomex.Common.Interfaces
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models

Namespace Services

    Partial Public Class ConfigurationService
        Inherits Global.Zalnomex.Common.Services.ConfigurationService

#Region "Static Members"

        Public Shared Property Version As String = "2023"
        ''' <summary>
        ''' The percent-delimited tokens stay in the text as written; no member of this class
        ''' expands them.
        ''' </summary>
        Public Shared Property VaultExplorerLinks As String = "%APPDATA%\Autodesk\VaultCommon\Servers\Services_Security_12_16_2021\%VAULTSERVERNAME%\Vaults\%VAULTNAME%\Objects\Shortcuts.xml"
        ''' <summary>
        ''' Sectioned key=value text, one pair per line joined with CRLF; CHORD TOLERANCE uses a
        ''' comma as the decimal separator.
        ''' </summary>
        Public Shared Property ExportInventorDrawingToDwgConfiguration As String = "[EXPORT SELECT OPTIONS]" & vbCrLf &
"AUTOCAD VERSION=AutoCAD 2018" & vbCrLf &
"CREATE AUTOCAD MECHANICAL=No" & vbCrLf &
"USE TRANSMITTAL=No" & vbCrLf &
"USE CUSTOMIZE=No" & vbCrLf &
"CUSTOMIZE FILE=C:\Users\Public\Documents\Autodesk\Inventor 2023\Design Data\DWG-DXF\FlatPattern.xml" & vbCrLf &
"CREATE LAYER GROUP=No" & vbCrLf &
"PARTS ONLY=No" & vbCrLf &
"REPLACE SPLINE=No" & vbCrLf &
"CHORD TOLERANCE=0,001000" & vbCrLf &
"[EXPORT PROPERTIES]" & vbCrLf &
"SELECTED PROPERTIES=" & vbCrLf &
"[EXPORT DESTINATION]" & vbCrLf &
"SPACE=Model" & vbCrLf &
"SCALING=Geometry" & vbCrLf &
"ALL SHEETS=Yes" & vbCrLf &
"MAPPING=MapsBest" & vbCrLf &
"MODEL GEOMETRY ONLY=No" & vbCrLf &
"EXPLODE DIMENSIONS=No" & vbCrLf &
"SYMBOLS ARE BLOCKED=Yes" & vbCrLf &
"AUTOCAD TEMPLATE=" & vbCrLf &
"DESTINATION DXF=No" & vbCrLf &
"USE ACI FOR ENTITIES AND LAYERS=No" & vbCrLf &
"ALLOW RASTER VIEWS=No" & vbCrLf &
"SHOW DESTINATION PAGE=Yes" & vbCrLf &
"ENABLE POSTPROCESS=Yes" & vbCrLf &
"[EXPORT LINE TYPE & LINE SCALE]" & vbCrLf &
"LINE TYPE FILE=C:\Users\Public\Documents\Autodesk\Inventor 2023\COMPATIBILITY\Support\invANSI.lin" & vbCrLf &
"Continuous=Continuous;0," & vbCrLf &
"Dashed=DASHED;0," & vbCrLf &
"Dashed Space=DASHED_SPACE;0," & vbCrLf &
"Long Dash Dotted=LONG_DASH_DOTTED;0," & vbCrLf &
"Long Dash Double Dot=LONG_DASH_DOUBLE_DOT;0," & vbCrLf &
"Long Dash Triple Dot=LONG_DASH_TRIPLE_DOT;0," & vbCrLf &
"Dotted=DOTTED;0," & vbCrLf &
"Chain=CHAIN;0," & vbCrLf &
"Double Dash Chain=DOUBLE_DASH_CHAIN;0," & vbCrLf &
"Dash Double Dot=DASH_DOUBLE_DOT;0," & vbCrLf &
"Dash Dot=DASH_DOT;0," & vbCrLf &
"Double Dash Dot=DOUBLE_DASH_DOT;0," & vbCrLf &
"Double Dash Double Dot=DOUBLE_DASH_DOUBLE_DOT;0," & vbCrLf &
"Dash Triple Dot=DASH_TRIPLE_DOT;0," & vbCrLf &
"Double Dash Triple Dot=DOUBLE_DASH_TRIPLE_DOT;0,"

        ''' <summary>
        ''' Matches the DWG text line for line except DESTINATION DXF, which is Yes here and No
        ''' there, so any edit to one block usually belongs in both.
        ''' </summary>
        Public Shared Property ExportInventorDrawingToDxfConfiguration As String = "[EXPORT SELECT OPTIONS]" & vbCrLf &
"AUTOCAD VERSION=AutoCAD 2018" & vbCrLf &
"CREATE AUTOCAD MECHANICAL=No" & vbCrLf &
"USE TRANSMITTAL=No" & vbCrLf &
"USE CUSTOMIZE=No" & vbCrLf &
"CUSTOMIZE FILE=C:\Users\Public\Documents\Autodesk\Inventor 2023\Design Data\DWG-DXF\FlatPattern.xml" & vbCrLf &
"CREATE LAYER GROUP=No" & vbCrLf &
"PARTS ONLY=No" & vbCrLf &
"REPLACE SPLINE=No" & vbCrLf &
"CHORD TOLERANCE=0,001000" & vbCrLf &
"[EXPORT PROPERTIES]" & vbCrLf &
"SELECTED PROPERTIES=" & vbCrLf &
"[EXPORT DESTINATION]" & vbCrLf &
"SPACE=Model" & vbCrLf &
"SCALING=Geometry" & vbCrLf &
"ALL SHEETS=Yes" & vbCrLf &
"MAPPING=MapsBest" & vbCrLf &
"MODEL GEOMETRY ONLY=No" & vbCrLf &
"EXPLODE DIMENSIONS=No" & vbCrLf &
"SYMBOLS ARE BLOCKED=Yes" & vbCrLf &
"AUTOCAD TEMPLATE=" & vbCrLf &
"DESTINATION DXF=Yes" & vbCrLf &
"USE ACI FOR ENTITIES AND LAYERS=No" & vbCrLf &
"ALLOW RASTER VIEWS=No" & vbCrLf &
"SHOW DESTINATION PAGE=Yes" & vbCrLf &
"ENABLE POSTPROCESS=Yes" & vbCrLf &
"[EXPORT LINE TYPE & LINE SCALE]" & vbCrLf &
"LINE TYPE FILE=C:\Users\Public\Documents\Autodesk\Inventor 2023\COMPATIBILITY\Support\invANSI.lin" & vbCrLf &
"Continuous=Continuous;0," & vbCrLf &
"Dashed=DASHED;0," & vbCrLf &
"Dashed Space=DASHED_SPACE;0," & vbCrLf &
"Long Dash Dotted=LONG_DASH_DOTTED;0," & vbCrLf &
"Long Dash Double Dot=LONG_DASH_DOUBLE_DOT;0," & vbCrLf &
"Long Dash Triple Dot=LONG_DASH_TRIPLE_DOT;0," & vbCrLf &
"Dotted=DOTTED;0," & vbCrLf &
"Chain=CHAIN;0," & vbCrLf &
"Double Dash Chain=DOUBLE_DASH_CHAIN;0," & vbCrLf &
"Dash Double Dot=DASH_DOUBLE_DOT;0," & vbCrLf &
"Dash Dot=DASH_DOT;0," & vbCrLf &
"Double Dash Dot=DOUBLE_DASH_DOT;0," & vbCrLf &
"Double Dash Double Dot=DOUBLE_DASH_DOUBLE_DOT;0," & vbCrLf &
"Dash Triple Dot=DASH_TRIPLE_DOT;0," & vbCrLf &
"Double Dash Triple Dot=DOUBLE_DASH_TRIPLE_DOT;0,"

        ''' <summary>
        ''' Fixed absolute path, not derived from the environment or the connection; being a
        ''' settable shared property, an assignment changes it for the whole process.
        ''' </summary>
        Public Shared Property ErrorCodesPath As String = "C:\ProgramData\Fenlatra AB\iTools Vault Common\ErrorCodes\Vault error-codes.txt"

#Region "State"

        ''' <summary>
        ''' Storage key that the JobsScheduled getter reads on first access; changing it after that
        ''' first read has no effect until the cache is cleared.
        ''' </summary>
        Public Shared Property JobsScheduledConfigurationVaultStorageKey As String = "Zalnomex.ScheduledJobs"

#End Region

#End Region

        ''' <summary>
        ''' Runs once before the first use of any shared member, so the four condition-list
        ''' dictionaries start out empty rather than Nothing.
        ''' </summary>
        Shared Sub New()
            _stateConditionList = New Dictionary(Of String, Zalnomex.Common.Vault.Models.ConditionList)
            _stateHistoricalConditionList = New Dictionary(Of String, Zalnomex.Common.Vault.Models.ConditionList)
            _categoryConditionList = New Dictionary(Of String, Zalnomex.Common.Vault.Models.ConditionList)
            _extensionConditionList = New Dictionary(Of String, Zalnomex.Common.Vault.Models.ConditionList)
        End Sub

#Region "Property"

        ''' <summary>
        ''' Backing cache for the path below; Nothing or empty means it has not been built yet.
        ''' </summary>
        Private Shared Property _vaultExplorerViewStylesConfigurationFilePath As String

        Public Shared ReadOnly Property VaultExplorerViewStylesConfigurationFilePath As String
            Get
                ' The path is built only once, so a later change of server or vault is not picked
                ' up while the cache is set. VaultService.Instance.Connection must exist on the
                ' first read.
                If String.IsNullOrEmpty(_vaultExplorerViewStylesConfigurationFilePath) Then
                    ' Example: with Version "2023", server S and vault V this gives
                    ' %APPDATA%\Autodesk\Autodesk Vault Professional
                    ' 2023\Servers\S\Vaults\V\Objects\ViewStyles.xml, with %APPDATA% resolved from
                    ' the environment.
                    _vaultExplorerViewStylesConfigurationFilePath = Path.Combine(Environment.GetEnvironmentVariable("APPDATA"), $"Autodesk\Autodesk Vault Professional {Version}\Servers\{VaultService.Instance.Connection.Server}\Vaults\{VaultService.Instance.Connection.Vault}\Objects\ViewStyles.xml")
                End If
                Return _vaultExplorerViewStylesConfigurationFilePath
            End Get
        End Property

        ''' <summary>
        ''' Backing cache for JobsScheduled; Nothing means the list has not been loaded from vault
        ''' storage yet.
        ''' </summary>
        Private Shared Property _jobsScheduled As ObservableCollection(Of Object)

        Public Shared Property JobsScheduled As ObservableCollection(Of Object)
            Get
                If _jobsScheduled Is Nothing Then
                    ' Starts from an empty collection, so a missing or empty stored value still
                    ' yields a non-null, empty list.
                    _jobsScheduled = New ObservableCollection(Of Object)
                    Dim configurations As ObservableCollection(Of Object)
                    configurations = GetVaultData(Of ObservableCollection(Of Object))(JobsScheduledConfigurationVaultStorageKey)
                    If configurations.IsNullOrEmpty = False Then
                        ' Only a stored collection with items replaces the empty one, after
                        ' conversion by ToCommonConfigurations.
                        _jobsScheduled = ToCommonConfigurations(configurations)
                    End If
                End If
                Return _jobsScheduled
            End Get
            Set(value As ObservableCollection(Of Object))
                ' Replaces the cached list without writing it to vault storage; assigning Nothing
                ' makes the next get reload from storage.
                _jobsScheduled = value
            End Set
        End Property

#End Region

#Region "Events"

        ''' <summary>
        ''' These events are Shared, so handlers attach to the type itself and stay subscribed for
        ''' the life of the process unless removed with RemoveHandler.
        ''' </summary>
        Public Shared Event OnGetUsesFiltersList As OnGetUsesFiltersListEventHandler

        Public Shared Event OnGetAttachmentCollectorsList As OnGetAttachmentCollectorsListEventHandler

        Public Shared Event OnGetSynchronizationsList As OnGetSynchronizationsListEventHandler

        Public Shared Event OnGetLifeCycleChangeActionsList As OnGetLifeCycleChangeActionsListEventHandler

        Public Shared Event OnGetAttachmentValidateList As OnGetAttachmentValidateListEventHandler

        Public Shared Event OnGetNamingSchemeItemsList As OnGetNamingSchemeItemsListEventHandler

        Public Shared Event OnGetPathSchemeItemsList As OnGetPathSchemeItemsListEventHandler

#End Region

    End Class

End Namespace
