' Runs a configured set of iLogic rules against one open Inventor document as a job step. The run
' first downloads the configured rule and add-in folders from Vault. It can check the file out,
' then points the rule engine at the downloaded folders and runs the external rules before the
' document's own rules. It closes the documents, can check the file back in, and queues follow-on
' jobs. The target host is chosen by the configuration's UseInventor flag, either the full
' Inventor application or the job's Inventor server. That choice is made the same way in every
' place a host object is needed, so each step acts on the same host. A per-day text log collects
' what ran and any failure.
Imports System.IO
Imports System.Text
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Utils
Imports Autodesk.Connectivity.Explorer.Extensibility
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Settings
Imports Newtonsoft.Json
Imports Zalnomex.Common
Imports Zalnomex.Common.Extension
Imports VDF = Autodesk.DataManagement.Client.Framework

Namespace Services
    Public Class JobProcessorInventoriLogicService
        Inherits JobProcessorServiceBase

        ''' <summary>
        ''' Narrows the base configuration to the iLogic job's settings; the stored object must be
        ''' of that type, or reading this property fails.
        ''' </summary>
        Public Shadows ReadOnly Property JobConfiguration As JobProcessorInventoriLogic
            Get
                Return MyBase.JobConfiguration
            End Get
        End Property

        Public ReadOnly Property InventorApplication As Inventor.Application
            Get
                Return Entries.JobProcessor.Instance.InventorService.InventorApplication
            End Get
        End Property

        ''' <summary>
        ''' The document that every external and internal rule is run against; it is set by the
        ''' constructor.
        ''' </summary>
        Public Property InventorDocument As Inventor.Document

        Public Sub New(ByVal jobConfiguration As Object, jobData As JobData, inventorDocument As Inventor.Document)
            MyBase.New(jobConfiguration, jobData)
            Me.InventorDocument = inventorDocument
        End Sub

        ''' <summary>
        ''' Builds a file name from today's short date, so one log file collects all runs of a day.
        ''' The directory is created each time the property is read, so the caller can append to the
        ''' file at once.
        ''' </summary>
        Public ReadOnly Property LogFile As String
            Get
                Dim logFilePath As String = Path.Combine(ConfigurationService.LogFilesPath,
                                                         $"iLogic\{DateTime.Now.ToShortDateString()}_iLogic_Log.txt")
                Call FileService.CreateDir(Path.GetDirectoryName(logFilePath), False)
                Return logFilePath
            End Get
        End Property

        ''' <summary>
        ''' Collects the Vault folders for every external rule directory and the add-in directory,
        ''' then fetches them in one acquire call. Local files older than the latest Vault version
        ''' are overwritten, so rules edited in Vault take effect on the next run. Any failure is
        ''' replaced by a single message naming the configuration.
        ''' </summary>
        Private Sub DownloadiLogic()
            Try
                Dim acquireFileSettings As AcquireFilesSettings
                Dim folderList As New List(Of Autodesk.Connectivity.WebServices.Folder)

                ' An empty list skips the lookup, so a job with no external rule directories sends
                ' no folder query.
                If JobConfiguration.ExternalRuleDirectories.Count > 0 Then
                    folderList.AddRange(
                        JobData.VaultService.Connection.WebServiceManager.DocumentService.FindFoldersByPaths(
                            JobConfiguration.ExternalRuleDirectories.ToArray).ToArray)
                End If

                If Not String.IsNullOrEmpty(JobConfiguration.AddInsDirectory) Then
                    ' Only the first folder returned for the add-in path is used.
                    folderList.Add(
                        JobData.VaultService.Connection.WebServiceManager.DocumentService.FindFoldersByPaths(
                            {JobConfiguration.AddInsDirectory}).First)
                End If

                acquireFileSettings = New AcquireFilesSettings(JobData.VaultService.Connection, True)
                acquireFileSettings.OptionsResolution.OverwriteOption =
                    AcquireFilesSettings.AcquireFileResolutionOptions.OverwriteOptions.
                        OverwriteAllOlderLocalWorkingFilesWithLatestVersion
                acquireFileSettings.DefaultAcquisitionOption = AcquireFilesSettings.AcquisitionOption.Download

                folderList.ForEach(Sub(x) acquireFileSettings.AddEntityToAcquire(x.ToFolder))
                VaultService.Connection.FileManager.AcquireFiles(acquireFileSettings)
            Catch ex As Exception
                Throw New Exception(
                    $"Failed download rules and/or addins, please verify configuration for: {JobConfiguration.Description}")
            End Try
        End Sub

        ''' <summary>
        ''' Looks up the add-in by a fixed id in the host the configuration selects, and activates
        ''' it if it is loaded but inactive. RunRules reads the add-in's Automation object, so the
        ''' add-in must be active first.
        ''' </summary>
        Private Function GetiLogicAddin() As Inventor.ApplicationAddIn
            Try
                Const addInGuid As String = "{3BDD8D79-2179-4B11-8A5A-257B1C0263AC}"

                Dim addIn As Inventor.ApplicationAddIn

                If JobConfiguration.UseInventor Then
                    addIn = InventorApplication.ApplicationAddIns.ItemById(addInGuid)
                Else
                    addIn = JobData.InventorServer.ApplicationAddIns.ItemById(addInGuid)
                End If

                If Not addIn.Activated Then
                    addIn.Activate()
                End If

                Return addIn
            Catch ex As Exception
                Throw New Exception($"Failed get iLogic add-in from inventor server: {ex.Message}")
            End Try
        End Function

        Public Sub RunRules()
            Dim logBuilder = New StringBuilder()
            Dim fileCheckedOutByJob As Boolean = False

            Try
                logBuilder.AppendLine($"Start execution of iLogic configuration: {JobConfiguration.Description}")

                ' The automation object is late bound, so every member call on it below is
                ' resolved at run time.
                Dim rAutomation As Object = GetiLogicAddin.Automation

                DownloadiLogic()

                ' An existing check-out by anyone aborts the job before any rule runs. The flag
                ' set after the check-out tells the error handler whether this job owns the
                ' check-out.
                If JobConfiguration.CheckOutAndInFile Then
                    If JobData.Entity.ToFileIteration.IsCheckedOut Then Throw New Exception("File already checked out")

                    JobData.CheckOutFile(True)
                    fileCheckedOutByJob = True
                    ' Clears the read-only attribute on the local copy so rules can save changes
                    ' to it.
                    IO.File.SetAttributes(JobData.EntityWorkFolderFullName, FileAttributes.Normal)
                End If

                ' Both rule flags are cleared before any rule runs.
                rAutomation.RulesOnEventsEnabled = False
                rAutomation.RulesEnabled = False

                Dim addinDir As Object = rAutomation.FileOptions
                ' The rule engine is given the local working-folder paths that match the Vault
                ' folders downloaded above, so it reads the copies fetched by DownloadiLogic.
                addinDir.AddinDirectory = JobConfiguration.AddInsDirectory.ToWorkFolderFullName()
                addinDir.ExternalRuleDirectories =
                    JobConfiguration.ExternalRuleDirectories.Select(Function(x) x.ToWorkFolderFullName()).ToArray()

                rAutomation.LogControl.Level = JobConfiguration.LogLevel

                ' External rules run in configured order. A nonzero result throws, so no later
                ' external or internal rule runs.
                For Each rule As String In JobConfiguration.ExternalRules
                    logBuilder.AppendLine($"Execute external rule {rule}")

                    Dim ruleArguments As Inventor.NameValueMap

                    If JobConfiguration.UseInventor Then
                        ruleArguments = InventorApplication.TransientObjects.CreateNameValueMap()
                    Else
                        ruleArguments = JobData.InventorServer.TransientObjects.CreateNameValueMap()
                    End If

                    ' Each rule gets a fresh map that holds the serialized job arguments.
                    AddRuleArgument(ruleArguments)

                    ' The message box blocks the job until someone dismisses it, which leaves time
                    ' to attach a debugger before the rule starts.
                    If JobConfiguration.BreakForDebug Then
                        System.Windows.MessageBox.Show("You opted to break for Visual Studio rule debugging? If so, attach to Inventor.exe or VaultInventorServer.exe now, then continue...",
                                                       "iTools", System.Windows.MessageBoxButton.OK,
                                                       System.Windows.MessageBoxImage.Exclamation)
                    End If

                    Dim resultValue As Object = rAutomation.RunExternalRuleWithArguments(InventorDocument, rule,
                                                                                         ruleArguments)

                    If resultValue <> 0 Then Throw New Exception("Job failed due to failure in external rule: " & rule)
                Next

                Dim rules As Object = rAutomation.Rules(InventorDocument)

                Dim iLogicRules As New List(Of Object)

                ' Chooses the document's own rules to run. Named keeps rules whose name appears in
                ' InternalRules, Active keeps rules marked active, and All keeps every rule. A
                ' document with no rules gives an empty list, so no internal rule runs.
                Select Case JobConfiguration.InternalRuleOption
                    Case iLogicInternalRuleOption.Named
                        If rules IsNot Nothing Then
                            For Each Rule In rules
                                If JobConfiguration.InternalRules.Any(Function(x) Rule.Name = x) Then
                                    iLogicRules.Add(Rule)
                                End If
                            Next
                        End If
                    Case iLogicInternalRuleOption.Active
                        If rules IsNot Nothing Then
                            For Each Rule In rules
                                If Rule.IsActive = True Then iLogicRules.Add(Rule)
                            Next
                        End If
                    Case iLogicInternalRuleOption.All
                        If rules IsNot Nothing Then
                            For Each Rule In rules
                                iLogicRules.Add(Rule)
                            Next
                        End If
                End Select

                If iLogicRules.Count >= 1 Then
                    For Each Rule In iLogicRules
                        logBuilder.AppendLine($"Execute internal rule {Rule}")

                        Dim resultValue As Object = rAutomation.RunRule(InventorDocument, Rule.Name)

                        If resultValue <> 0 Then
                            Throw New Exception("Job failed due to failure in internal rule: " & Rule.Name)
                        End If
                    Next
                End If

                ' Closes the host's open documents before check-in, so the checked-in file is not
                ' held open by the host.
                If JobConfiguration.UseInventor Then
                    InventorApplication.Documents.CloseAll(False)
                Else
                    JobData.InventorServer.Documents.CloseAll(False)
                End If


                If JobConfiguration.CheckOutAndInFile Then
                    ' The check-in comment lists external rules first, then internal rules, joined
                    ' by semicolons. For example, external "A", "B" and internal "C" give
                    ' "Executing iLogic rules : A;B;C".
                    Dim internalRules = iLogicRules.Select(Function(x) CStr(x.Name)).ToArray
                    Dim comment =
                            $"Executing iLogic rules : {String.Join(";", JobConfiguration.ExternalRules.ToArray().Concat(internalRules).ToArray())}"
                    JobData.CheckInFile(comment)
                End If

                MyBase.QueueJobsAfterJob(-1)
            Catch ex As Exception
                ' The check-out is undone only when this job made it and the file is still checked
                ' out. This leaves a check-out made by someone else untouched, and it skips the
                ' undo if check-in already succeeded.
                logBuilder.AppendLine($"Exception {ex.Message.ToErrorDescription()}")
                If JobConfiguration.CheckOutAndInFile AndAlso fileCheckedOutByJob AndAlso JobData.Entity.ToFileIteration.IsCheckedOut Then
                    JobData.UndoCheckOutFile()
                End If

                Throw ex
            Finally
                ' Runs on success and failure, so the failure message written above is saved
                ' before the exception leaves the method.
                If Not String.IsNullOrWhiteSpace(logBuilder.ToString()) Then
                    IO.File.AppendAllText(LogFile, logBuilder.ToString())
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Packs the job data and the current Vault session id into one JSON string under the key
        ''' "iLogicRuleArguments". A rule reads that single value to reach the job's context and
        ''' reuse the open session.
        ''' </summary>
        Private Sub AddRuleArgument(ByRef ruleArguments As Inventor.NameValueMap)
            Dim ruleArgument As New iLogicRuleArguments(JobData)
            ruleArgument.VaultConnection.SessionId = JobData.VaultService.Connection.WebServiceManager.AuthService.Session.Id
            ruleArguments.Add("iLogicRuleArguments", JsonConvert.SerializeObject(ruleArgument))
        End Sub
    End Class
End Namespace
