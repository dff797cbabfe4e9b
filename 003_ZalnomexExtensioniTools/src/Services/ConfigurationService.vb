' Extends the shared vault configuration service with static settings for the iTools extension:
' storage keys and file paths for profiles, workfolder synchronization states and jobs, all built
' once from Version when the type initializes. Profiles are read lazily from the vault while it is
' connected, or from a local file, and the vault cache is dropped on a connection change. The job
' list merges registered job types with saved activation flags. Other helpers turn JSON items into
' typed data card settings, map each setting to its editor controls, and resolve extension
' assemblies from disc, with events letting other code add or replace results.
Imports System.Collections.Generic
Imports System.IO
Imports System.Reflection
Imports Newtonsoft.Json
Imports Zalnomex.Extension.iTools.Models
Imports Zalnomex.Extension.iTools.Views.Controls
Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Enums

Namespace Services
    Public Class ConfigurationService
        Inherits Zalnomex.Common.Vault.Services.ConfigurationService

        ''' <summary>
        ''' Raised after the built-in controls are added; returnControls is passed ByRef, so
        ''' handlers can append their own editors or swap the list.
        ''' </summary>
        Public Shared Event OnToCommoniToolsConfigurationControls(ByVal configuration As Object, ByRef returnControls As List(Of Object))
        ''' <summary>
        ''' Raised after the name switch with the parsed JSON; handlers can set returnConfiguration,
        ''' which is the only way a type the switch does not know can get a non-Nothing result.
        ''' </summary>
        Public Shared Event OnToCommoniToolsConfiguration(ByVal configuration As Object, ByVal jsonData As Object, ByRef returnConfiguration As Object)

        ''' <summary>
        ''' Passed ByRef, so a handler may replace the profile collection that was just loaded from
        ''' the vault.
        ''' </summary>
        Public Shared Event OnLoadiToolsConfigurations(ByRef iToolsConfigurations As ObservableCollection(Of iToolsConfiguration))

#Region "iTools Configurations"
        Private Shared _iToolsConfigurationVaultStorageBaseKey As String = "iTools.Configurations."
        Public Shared Property iToolsConfigurationVaultStorageBaseKey As String
            Get
                Return _iToolsConfigurationVaultStorageBaseKey
            End Get
            Set(value As String)
                _iToolsConfigurationVaultStorageBaseKey = value
            End Set
        End Property

        ''' <summary>
        ''' Static fields initialize in source order, so this reads the base key default; with a
        ''' Version of 5 the key is "iTools.Configurations.5". Setting the base key later does not
        ''' rebuild this key or the path below.
        ''' </summary>
        Private Shared _iToolsConfigurationVaultStorageKey As String = String.Format("{0}{1}", _iToolsConfigurationVaultStorageBaseKey, Version)
        Public Shared Property iToolsConfigurationVaultStorageKey As String
            Get
                Return _iToolsConfigurationVaultStorageKey
            End Get
            Set(value As String)
                _iToolsConfigurationVaultStorageKey = value
            End Set
        End Property

        ''' <summary>
        ''' Reading LocalConfigurationsPath here creates the configuration folder during type
        ''' initialization; the storage key becomes the file name inside it.
        ''' </summary>
        Private Shared _iToolsLocalConfigurationPath As String = Path.Combine(LocalConfigurationsPath, iToolsConfigurationVaultStorageKey)
        Public Shared Property iToolsLocalConfigurationPath As String
            Get
                Return _iToolsLocalConfigurationPath
            End Get
            Set(value As String)
                _iToolsLocalConfigurationPath = value
            End Set
        End Property
#End Region

#Region "iTools Workfolder Synchronisation States"
        Private Shared _iToolsWorkfolderSynchronizationStatesStorageBaseKey As String = "iTools.WorkfolderSynchronizationStates."
        Public Shared Property iToolsWorkfolderSynchronizationStatesStorageBaseKey As String
            Get
                Return _iToolsWorkfolderSynchronizationStatesStorageBaseKey
            End Get
            Set(value As String)
                _iToolsWorkfolderSynchronizationStatesStorageBaseKey = value
            End Set
        End Property

        ''' <summary>
        ''' Built once from the default base key and Version, like the configuration key above.
        ''' </summary>
        Private Shared _iToolsWorkfolderSynchronizationStatesStorageKey As String = String.Format("{0}{1}", _iToolsWorkfolderSynchronizationStatesStorageBaseKey, Version)
        Public Shared Property iToolsWorkfolderSynchronizationStatesStorageKey As String
            Get
                Return _iToolsWorkfolderSynchronizationStatesStorageKey
            End Get
            Set(value As String)
                _iToolsWorkfolderSynchronizationStatesStorageKey = value
            End Set
        End Property

        Private Shared _iToolsWorkfolderSynchronizationStatesPath As String = Path.Combine(LocalConfigurationsPath, iToolsWorkfolderSynchronizationStatesStorageKey)
        Public Shared Property iToolsWorkfolderSynchronizationStatesPath As String
            Get
                Return _iToolsWorkfolderSynchronizationStatesPath
            End Get
            Set(value As String)
                _iToolsWorkfolderSynchronizationStatesPath = value
            End Set
        End Property
#End Region

#Region "iTools Jobs"
        Private Shared _iToolsJobsStorageBaseKey As String = "iTools.Jobs."
        Public Shared Property iToolsJobsStorageBaseKey As String
            Get
                Return _iToolsJobsStorageBaseKey
            End Get
            Set(value As String)
                _iToolsJobsStorageBaseKey = value
            End Set
        End Property

        ''' <summary>
        ''' Built once from the default base key and Version, like the configuration key above.
        ''' </summary>
        Private Shared _iToolsJobsStorageKey As String = String.Format("{0}{1}", _iToolsJobsStorageBaseKey, Version)
        Public Shared Property iToolsJobsStorageKey As String
            Get
                Return _iToolsJobsStorageKey
            End Get
            Set(value As String)
                _iToolsJobsStorageKey = value
            End Set
        End Property

        Private Shared _iToolsJobsPath As String = Path.Combine(LocalConfigurationsPath, iToolsJobsStorageKey)
        Public Shared Property iToolsJobsPath As String
            Get
                Return _iToolsJobsPath
            End Get
            Set(value As String)
                _iToolsJobsPath = value
            End Set
        End Property

        ''' <summary>
        ''' Backing cache for Jobs; once it is built, later reads return it without touching the
        ''' registry or the file again.
        ''' </summary>
        Private Shared Property _jobs As ObservableCollection(Of JobNameBase)
        Public Shared ReadOnly Property Jobs As ObservableCollection(Of JobNameBase)
            Get
                ' The list is built on first read only: registered job types first, then values
                ' from the saved file merged in, then sorted by name.
                If _jobs Is Nothing Then
                    _jobs = New ObservableCollection(Of JobNameBase)

                    For Each JobTypeId In Zalnomex.Loader.Vault.Functions.GetRegistredJobs
                        ' Skips repeated ids, so each job name appears once.
                        If Not _jobs.Any(Function(x) x.Name = JobTypeId) Then
                            _jobs.Add(New JobNameBase(JobTypeId))
                        End If
                    Next

                    If IO.File.Exists(iToolsJobsPath) Then

                        Dim local_StudioJobs = ConfigurationService.DeserializeJsonStringFromDisc(Of ObservableCollection(Of JobNameBase))(iToolsJobsPath)


                        ' Only IsActive is copied from the file for jobs that are already
                        ' registered; the rest of each registered job stays as constructed.
                        For Each job As JobNameBase In _jobs

                            Dim file_StudioJobs = local_StudioJobs.FirstOrDefault(Function(x) x.Name = job.Name)
                            If file_StudioJobs IsNot Nothing Then
                                job.IsActive = file_StudioJobs.IsActive
                            End If
                        Next

                        ' Jobs saved on disc but no longer registered are kept as whole file
                        ' objects, so a saved flag survives even while its type is missing.
                        For Each job As JobNameBase In local_StudioJobs
                            If Not _jobs.Any(Function(x) x.Name = job.Name) Then
                                _jobs.Add(job)
                            End If
                        Next
                    End If

                    ' Sorting goes through a copy and refills the same collection object, so any
                    ' reference already held to _jobs sees the sorted order.
                    Dim list As New List(Of JobNameBase)
                    For Each job In _jobs.OrderBy(Function(x) x.Name)
                        list.Add(job)
                    Next
                    _jobs.Clear()
                    list.ForEach(Sub(x) _jobs.Add(x))
                End If
                Return _jobs
            End Get
        End Property
#End Region

        Public Shared ReadOnly Property LogFilesPath As String
            Get
                ' The folder is created on every read, not only on the first one.
                FileService.CreateDir("C:\ProgramData\Fenlatra AB\iTools Vault Common\LogFiles", False)
                Return "C:\ProgramData\Fenlatra AB\iTools Vault Common\LogFiles"
            End Get
        End Property

        Public Shared ReadOnly Property LocalConfigurationsPath As String
            Get
                FileService.CreateDir("C:\ProgramData\Fenlatra AB\iTools Vault Common\Configuration", False)
                Return "C:\ProgramData\Fenlatra AB\iTools Vault Common\Configuration"
            End Get
        End Property

        ''' <summary>
        ''' ResolveiTools builds its folder from Version directly, so setting this property does not
        ''' change where assemblies are searched for.
        ''' </summary>
        Public Shared Property ExtensionsPath As String = $"C:\ProgramData\Fenlatra AB\iTools Vault {Version}\Extensions"

#Region "iToolsConfigurations"
        Private Shared Property _iToolsConfigurations As ObservableCollection(Of iToolsConfiguration)
        ''' <summary>
        ''' The optional reload flag forces a fresh vault read; the setter ignores it and only
        ''' replaces the cache.
        ''' </summary>
        Public Shared Property iToolsConfigurations(Optional reload As Boolean = False) As ObservableCollection(Of iToolsConfiguration)
            Get
                If _iToolsConfigurations Is Nothing OrElse
                    reload = True Then


                    ' With no connected vault the cached value is returned unchanged, which is
                    ' Nothing before the first successful load.
                    If VaultService.Instance IsNot Nothing AndAlso VaultService.Instance.IsConnected Then
                        ' Removing before adding keeps exactly one subscription, no matter how
                        ' often the collection is reloaded.
                        RemoveHandler VaultService.OnVaultConnetionChanged, AddressOf OnVaultConnetionChanged
                        AddHandler VaultService.OnVaultConnetionChanged, AddressOf OnVaultConnetionChanged

                        _iToolsConfigurations = GetVaultData(Of ObservableCollection(Of iToolsConfiguration))(iToolsConfigurationVaultStorageKey)

                        RaiseEvent OnLoadiToolsConfigurations(_iToolsConfigurations)
                    End If
                End If

                Return _iToolsConfigurations
            End Get
            Set(value As ObservableCollection(Of iToolsConfiguration))
                _iToolsConfigurations = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the first profile flagged active, or Nothing when none is active or nothing
        ''' could be loaded; reload is passed through to the vault read.
        ''' </summary>
        Public Shared ReadOnly Property ActiveiToolsVaultProfile(Optional reload As Boolean = False) As iToolsConfiguration
            Get

                Dim configurations = iToolsConfigurations(reload)
                If configurations Is Nothing Then Return Nothing

                Return configurations.FirstOrDefault(Function(x) x.IsActive)
            End Get
        End Property
#End Region

#Region "iToolsConfigurations Local Disc"
        Private Shared Property _iToolsConfigurationsLocalDisc As ObservableCollection(Of iToolsConfiguration)
        Public Shared Property iToolsConfigurationsLocalDisc As ObservableCollection(Of iToolsConfiguration)
            Get
                ' A missing file leaves the cache Nothing, so the file is checked again on every
                ' later read until it appears.
                If _iToolsConfigurationsLocalDisc Is Nothing Then
                    If IO.File.Exists(iToolsLocalConfigurationPath) Then
                        Dim s = ConfigurationService.DeserializeJsonStringFromDisc(Of ObservableCollection(Of iToolsConfiguration))(iToolsLocalConfigurationPath)
                        _iToolsConfigurationsLocalDisc = s
                    End If
                End If
                Return _iToolsConfigurationsLocalDisc
            End Get
            Set(value As ObservableCollection(Of iToolsConfiguration))
                _iToolsConfigurationsLocalDisc = value
            End Set
        End Property
        Public Shared ReadOnly Property ActiveiToolsVaultProfileLocalDisc As iToolsConfiguration
            Get

                Dim configurations = iToolsConfigurationsLocalDisc
                If configurations Is Nothing Then Return Nothing

                Return configurations.FirstOrDefault(Function(x) x.IsActive)
            End Get
        End Property

        ''' <summary>
        ''' Reading Jobs builds the merged list first if it has not been built yet, so the saved
        ''' file always holds registered jobs plus earlier saved ones.
        ''' </summary>
        Public Shared Sub SaveJobs()
            ConfigurationService.SerializeToJsonString(Jobs, iToolsJobsPath)
        End Sub

#End Region

        Private Shared Sub OnVaultConnetionChanged(sender As Object, e As Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections.ConnectionEventArgs, connectionState As VaultConnectionChange)
            ' Only for this state value is the profile cache cleared, so the next read of
            ' iToolsConfigurations loads again from the vault.
            If connectionState = 1 Then

                _iToolsConfigurations = Nothing
            End If

        End Sub

        ''' <summary>
        ''' Items that are already ConfigurationBase objects pass through untouched; every other
        ''' item is converted from its JSON text, and an unknown kind adds Nothing unless an event
        ''' handler supplies a value.
        ''' </summary>
        Public Shared Function ToCommoniToolsConfigurations(configurations As IEnumerable(Of Object)) As ObservableCollection(Of Object)
            Dim item As New ObservableCollection(Of Object)
            For Each configuration As Object In configurations

                If TypeOf configuration Is ConfigurationBase Then
                    item.Add(configuration)
                Else
                    item.Add(ToCommoniToolsConfiguration(configuration))
                End If

            Next
            Return item
        End Function

        Private Shared Function ToCommoniToolsConfiguration(configuration As Object) As Object

            ' The item's text is parsed as dynamic JSON, and its Name member is read late-bound to
            ' choose the concrete type to deserialize.
            Dim json_object As Object = JsonConvert.DeserializeObject(Of System.Dynamic.ExpandoObject)(configuration.ToString())

            Dim returnConfiguration As Object = Nothing
            ' Select Case True runs the first case whose test is true; for example
            ' {"Name":"GroupBox",...} becomes a DataCardColumnGroupBox. The name strings must
            ' match the stored JSON exactly, including "VaultTexBox".
            Select Case True
                Case json_object.Name = "VaultTexBox"
                    returnConfiguration = JsonConvert.DeserializeObject(Of DataCardPropertyVaultTextBox)(configuration.ToString())
                Case json_object.Name = "VaultComboBox"
                    returnConfiguration = JsonConvert.DeserializeObject(Of DataCardPropertyVaultComboBox)(configuration.ToString())
                Case json_object.Name = "VaultImage"
                    returnConfiguration = JsonConvert.DeserializeObject(Of DataCardPropertyVaultImage)(configuration.ToString())
                Case json_object.Name = "VaultDatePicker"
                    returnConfiguration = JsonConvert.DeserializeObject(Of DataCardPropertyVaultDatePicker)(configuration.ToString())
                Case json_object.Name = "VaultCheckBox"
                    returnConfiguration = JsonConvert.DeserializeObject(Of DataCardPropertyVaultCheckBox)(configuration.ToString())
                Case json_object.Name = "GroupBox"
                    returnConfiguration = JsonConvert.DeserializeObject(Of DataCardColumnGroupBox)(configuration.ToString())
                Case json_object.Name = "TabControlTab"
                    returnConfiguration = JsonConvert.DeserializeObject(Of DataCardTabControlTab)(configuration.ToString())
            End Select

            RaiseEvent OnToCommoniToolsConfiguration(configuration, json_object, returnConfiguration)

            Return returnConfiguration
        End Function

        ''' <summary>
        ''' The checks are separate Ifs, not ElseIf, so an object that is of several of these types,
        ''' such as a subclass and its base, gets one control for each, in the order of the checks.
        ''' </summary>
        Public Shared Function ToCommoniToolsConfigurationControls(configuration As Object) As IEnumerable(Of Object)

            Dim returnControls As New List(Of Object)
            If TypeOf configuration Is DataCardPropertyBase Then
                returnControls.Add(New DataCardPropertyBaseConfigurationControl(configuration))
            End If
            If TypeOf configuration Is DataCardPropertyVaultBase Then
                returnControls.Add(New DataCardPropertyVaultBaseConfigurationControl(configuration))
            End If
            If TypeOf configuration Is DataCardPropertyVaultCheckBox Then
                returnControls.Add(New DataCardPropertyVaultCheckBoxConfigurationControl(configuration))
            End If
            If TypeOf configuration Is DataCardPropertyVaultDatePicker Then
                returnControls.Add(New DataCardPropertyVaultDatePickerConfigurationControl(configuration))
            End If
            If TypeOf configuration Is DataCardPropertyVaultImage Then
                returnControls.Add(New DataCardPropertyVaultImageConfigurationControl(configuration))
            End If
            If TypeOf configuration Is DataCardPropertyVaultComboBox Then
                returnControls.Add(New DataCardPropertyVaultComboBoxConfigurationControl(configuration))
            End If
            If TypeOf configuration Is DataCardPropertyVaultTextBox Then
                returnControls.Add(New DataCardPropertyVaultTextBoxConfigurationControl(configuration))
            End If
            If TypeOf configuration Is DataCardColumnBase Then
                returnControls.Add(New DataCardColumnBaseConfigurationControl(configuration))
            End If
            If TypeOf configuration Is DataCardColumnGroupBox Then
                returnControls.Add(New DataCardColumnGroupBoxConfigurationControl(configuration))
            End If
            If TypeOf configuration Is DataCardTabBase Then
                returnControls.Add(New DataCardTabBaseConfigurationControl(configuration))
            End If
            If TypeOf configuration Is DataCardTabControlTab Then
                returnControls.Add(New DataCardTabControlTabConfigurationControl(configuration))
            End If
            If TypeOf configuration Is VaultExplorerHiddenCommandBase Then
                returnControls.Add(New VaultExplorerHiddenCommandBaseConfigurationControl(configuration))
            End If


            RaiseEvent OnToCommoniToolsConfigurationControls(configuration, returnControls)

            ' Returns an array copy taken after the event, so controls added by handlers are
            ' included.
            Return returnControls.ToArray
        End Function


        ''' <summary>
        ''' Has the AssemblyResolve handler signature; it looks only in the extensions folder for
        ''' the current Version.
        ''' </summary>
        Public Shared Function ResolveiTools(sender As Object, args As ResolveEventArgs) As System.Reflection.Assembly

            Dim assembly_file_path As String = Path.Combine($"C:\ProgramData\Fenlatra AB\iTools Vault {Version}\Extensions", $"{New AssemblyName(args.Name).Name}.dll")


            ' Returning Nothing tells the runtime this handler could not supply the assembly.
            If Not IO.File.Exists(assembly_file_path) Then Return Nothing
            Return System.Reflection.Assembly.LoadFrom(assembly_file_path)

        End Function
    End Class
End Namespace
