' Turns a Vault job into an Inventor or AutoCAD export, print or rule run. It first checks that
' iTools has an active profile and an active configuration for the job type. It then downloads the
' job's file, opens it in Inventor, Inventor Server or AutoCAD, and hands the document to the
' service that matches the job type. One Inventor and one AutoCAD COM instance are cached per
' object and reused across calls. Every Inventor lookup also writes the cached instance into the
' shared InventorService. The cleanup methods close the open documents but keep the application
' instances.
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.Connectivity.Explorer.Extensibility
Imports Autodesk.DataManagement.Client.Framework.Vault
Imports Inventor
Imports Zalnomex.Common.Extension
Imports Zalnomex.Common.Extension.Entries
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services.VaultExplorer
Imports Zalnomex.Extension.iTools.Services

Namespace Commands
''' <summary>
''' Derived command classes implement ExecuteJob and call the methods here. All job state is read
''' through the JobProcessor singleton's JobData, so the methods depend on that data already being
''' filled for the running job.
''' </summary>
Public MustInherit Class JobProcessorCommandsBase

#Region "Properties"
    ''' <summary>
    ''' Get current job processor
    ''' </summary>
    ''' <value>
    ''' Current job processor, has to be set before job can be run.
    ''' </value>
    Public ReadOnly Property JobProcessor As JobProcessor
        Get
            Return JobProcessor.Instance
        End Get
    End Property

    ''' <summary>
    ''' Current job vault service
    ''' </summary>
    ''' <value>Returns current job processor vault service.</value>
    Public ReadOnly Property VaultService As VaultService
        Get
            ' Read on every access, so it follows whatever JobData currently holds.
            Return JobProcessor.JobData.VaultService
        End Get
    End Property

    ''' <summary>
    ''' Active jobprocessor configurations 
    ''' </summary>
    ''' <value>Enumerable of active job processors made for current job.</value>
    Public ReadOnly Property ActiveJobProcessorConfigurations As IEnumerable(Of Object)
        Get
            ' Recomputed on every access. It filters the active container's configurations down to
            ' those for the current job type. InitializeJob reads it twice, so the service is
            ' queried twice.
            Return Global.Zalnomex.Common.Vault.Services.ConfigurationService.GetJobProcessorConfigurations(
                                                                    JobProcessor.JobData.Job.JobType,
                                                                    ActiveJobProcessorContainer.JobProcessors.ToArray)
        End Get
    End Property

    ''' <summary>
    ''' Current active jobprocessorcontainer
    ''' </summary>
    ''' <value>Returns current jobprocessor.</value>
    Public ReadOnly Property ActiveJobProcessorContainer As JobProcessorContainer
        Get
            ' First throws InvalidOperationException when no container's JobName equals the job
            ' type. Every caller of ActiveJobProcessorConfigurations depends on a container
            ' existing for the type.
            Return Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfile(True).JobProcessor.JobProcessorContainers.First(
                Function(x) x.JobName = JobProcessor.JobData.Job.JobType)
        End Get
    End Property

#End Region

#Region "Public methods"
#Region "Create methods"

    ''' <summary>
    ''' Executes current job - must be implemeted in each jobprocessor.
    ''' </summary>
    Public MustOverride Sub ExecuteJob()

#End Region

#Region "Processor methods"

    ''' <summary>
    ''' Processes inventor jobprocessor jobs
    ''' </summary>
    ''' <param name="jobProcessorBase">Current modelstate jobprocessorbase made in explorer configuration editor.</param>
    ''' <param name="inventorDocument">Optional - expects an inventor document of type part, assebly, or drawing</param>
    ''' <param name="modelStateName">Optional - For cad format Inventor.Create.pdf3d, or Inventor.Create.jt, or Inventor.Create.stp, Inventor.Create.sat, 
    ''' Inventor.Create.adsk etc types, modelstatename is part of file name when using versionmodelstate.</param>
    Public Sub ProcessInventorJob(jobProcessorBase As JobProcessorBase, Optional inventorDocument As Document = Nothing, Optional modelStateName As String = Nothing) 
        ' Open inventor document if not set
        If inventorDocument Is Nothing Then inventorDocument = OpenInventorDocument(jobProcessorBase)

        ' use accordingly
        Select Case JobProcessor.JobData.Job.JobType
            ' Job types are matched as whole strings. A type with no Case does nothing, but the
            ' document has still been opened and the entity downloaded above. Model-state-aware
            ' exporters (adsk, dwg3d, ifc, stp and so on) receive modelStateName; dwf, dwg, dxf,
            ' image and pdf do not.
            Case "Inventor.Create.adsk"
                Call New JobProcessorExportInventorAdskService(jobProcessorBase, JobProcessor.JobData, inventorDocument, modelStateName).Translate()
            Case "Inventor.Create.dwf"
                Call New JobProcessorExportInventorDwfService(jobProcessorBase, JobProcessor.JobData, inventorDocument).Translate()
            Case "Inventor.Create.dwg"
                Call New JobProcessorExportInventorDwgService(jobProcessorBase, JobProcessor.JobData, inventorDocument).Translate
            Case "Inventor.Create.dwg3d"
                Call New JobProcessorExportInventorDwg3dService(jobProcessorBase, JobProcessor.JobData, inventorDocument, modelStateName).Translate()
            Case "Inventor.Create.dxf"
                Call New JobProcessorExportInventorDxfService(jobProcessorBase, JobProcessor.JobData, inventorDocument).Translate
            Case "Inventor.Create.ifc"
                Call New JobProcessorExportInventorIfcService(jobProcessorBase, JobProcessor.JobData, inventorDocument, modelStateName).Translate()
            Case "Inventor.Create.igs"
                Call New JobProcessorExportInventorIgsService(jobProcessorBase, JobProcessor.JobData, inventorDocument, modelStateName).Translate()
            Case "Inventor.Create.image"
                Call New JobProcessorExportInventorImageService(jobProcessorBase, JobProcessor.JobData, inventorDocument).Translate()
            Case "Inventor.Create.jt"
                Call New JobProcessorExportInventorJtService(jobProcessorBase, JobProcessor.JobData, inventorDocument, modelStateName).Translate()
            Case "Inventor.Create.pdf"
                Call New JobProcessorExportInventorPdfService(jobProcessorBase, JobProcessor.JobData, inventorDocument).Translate()
            Case "Inventor.Create.pdf3d"
                Call New JobProcessorExportInventorPdf3dService(jobProcessorBase, JobProcessor.JobData, inventorDocument, modelStateName).Translate()
            Case "Inventor.Create.rfa"
                Call New JobProcessorExportInventorRfaService(jobProcessorBase, JobProcessor.JobData, inventorDocument, modelStateName).Translate()
            Case "Inventor.Create.sat"
                Call New JobProcessorExportInventorSatService(jobProcessorBase, JobProcessor.JobData, inventorDocument, modelStateName).Translate()
            Case "Inventor.Create.SheetMetal.dxf"
                Call New JobProcessorExportInventorSheetMetalDxfService(jobProcessorBase, JobProcessor.JobData, inventorDocument, modelStateName).Translate()
            Case "Inventor.Create.stp"
                Call New JobProcessorExportInventorStpService(jobProcessorBase, JobProcessor.JobData, inventorDocument, modelStateName).Translate()
            Case "Inventor.Create.x_b"
                Call New JobProcessorExportInventorXbService(jobProcessorBase, JobProcessor.JobData, inventorDocument, modelStateName).Translate()
            Case "Inventor.Create.x_t"
                Call New JobProcessorExportInventorXtService(jobProcessorBase, JobProcessor.JobData, inventorDocument, modelStateName).Translate()
            Case "Inventor.Create.stl"
                Call New JobProcessorExportInventorStlService(jobProcessorBase, JobProcessor.JobData, inventorDocument, modelStateName).Translate
            Case "Inventor.Create.obj"
                Call New JobProcessorExportInventorObjService(jobProcessorBase, JobProcessor.JobData, inventorDocument, modelStateName).Translate
            ' Print and iLogic jobs use their own services and call PrintDrawing or RunRules
            ' instead of Translate.
            Case "Inventor.print"
                Call New JobProcessorInventorPrintService(jobProcessorBase, JobProcessor.JobData, inventorDocument).PrintDrawing()
            Case "Inventor.iLogic"
                Call New JobProcessorInventoriLogicService(jobProcessorBase, JobProcessor.JobData, inventorDocument).RunRules
        End Select
    End Sub

    ''' <summary>
    ''' Processes autocad jobprocessor jobs
    ''' </summary>
    ''' <param name="jobProcessorBase">Current modelstate jobprocessorbase made in explorer configuration editor.</param>
    Public Sub ProcessAutocadJob(jobProcessorBase As JobProcessorBase)
        ' Open autocad document
        Dim acadDoc = OpenAutocadDocument(jobProcessorBase)

        ' use accordingly       

        Select Case JobProcessor.JobData.Job.JobType
            ' Same dispatch as the Inventor path. An unmatched AutoCAD job type leaves the opened
            ' document untouched.
            Case "Autocad.Create.dxf"
                Call New JobProcessorExportAutocadDxfService(jobProcessorBase, JobProcessor.JobData, acadDoc).Translate
            Case "Autocad.Create.dwg"
                Call New JobProcessorExportAutocadDwgService(jobProcessorBase, JobProcessor.JobData, acadDoc).Translate
            Case "Autocad.Create.pdf"
                Call New JobProcessorExportAutocadPdfService(jobProcessorBase, JobProcessor.JobData, acadDoc).Translate
            Case "Autocad.Create.dwf"
                Call New JobProcessorExportAutocadDwfService(jobProcessorBase, JobProcessor.JobData, acadDoc).Translate()
        End Select
    End Sub

    ''' <summary>
    ''' Open current inventor document from current job.
    ''' </summary>
    ''' <param name="jobProcessor">Current jobprocessor containing inventor job.</param>
    ''' <returns>Inventor document</returns>
    Public Overloads Function OpenInventorDocument(jobProcessor As JobProcessorBase) As Document
        ' Both base types carry the same three settings, so each branch only casts and forwards
        ' them. Reading the settings needs one of these two bases.
        If TypeOf jobProcessor Is JobProcessorExportInventorBase Then
            Return OpenInventorDocument(
                CType(jobProcessor, JobProcessorExportInventorBase).UseInventor,
                CType(jobProcessor, JobProcessorExportInventorBase).FastOpen,
                CType(jobProcessor, JobProcessorExportInventorBase).VersionGatheringOption)
        ElseIf TypeOf jobProcessor Is JobProcessorInventorBase Then
            Return OpenInventorDocument(
                CType(jobProcessor, JobProcessorInventorBase).UseInventor,
                CType(jobProcessor, JobProcessorInventorBase).FastOpen,
                CType(jobProcessor, JobProcessorInventorBase).VersionGatheringOption)

        Else
            ' Reached for any configuration that derives from neither Inventor base, for example
            ' one passed from the AutoCAD path.
            Throw New Exception("Failed to open inventor document, jobProcessor of unknown type")
        End If

    End Function

    ''' <summary>
    ''' Open current inventor document from current job.
    ''' </summary>
    ''' <param name="useInventor">Flag if inventor should be used. False by default.</param>
    ''' <param name="fastOpen">Flag if inventor document should use 'fastopen'</param>
    ''' <param name="versionGatheringOption"></param>
    ''' <returns>Inventor document</returns>
    Public Overloads Function OpenInventorDocument(useInventor As Boolean, fastOpen As Boolean,
                                                   Optional versionGatheringOption As Currency.VersionGatheringOption =
                                                                                        Currency.VersionGatheringOption.
                                                                                        Latest) _
        As Document

        'REASON: Include attachments in download
        JobProcessor.JobData.DownloadEntity(versionGatheringOption, Not fastOpen)

        ' Always assigned in one of the four branches below: full Inventor or Inventor Server,
        ' each with or without FastOpen.
        Dim document As Document

        ' useInventor picks the full Inventor COM application, which is started or attached on
        ' demand. Otherwise the Inventor Server already held in JobData is used. The file path is
        ' always the downloaded entity in the work folder.
        If useInventor Then
            If fastOpen Then
                ' The True call starts or attaches Inventor and caches it. That is why the next
                ' line can safely use InventorApplication(False) to read the same instance.
                Dim nameValueMap As NameValueMap = InventorApplication(True).TransientObjects.CreateNameValueMap()
                nameValueMap.Add("FastOpen", True)
                ' The option map carries only the FastOpen flag. The final True asks Inventor to
                ' open the document visibly.
                document = InventorApplication(False).Documents.OpenWithOptions(JobProcessor.JobData.EntityWorkFolderFullName, nameValueMap, True)
            Else
                document = InventorApplication(True).Documents.Open(JobProcessor.JobData.EntityWorkFolderFullName, True)
            End If


            ' Keeps the shared InventorService pointed at the instance that opened the document.
            ' Later services use it, not Inventor Server.
            JobProcessor.InventorService.InventorApplication = InventorApplication(False)
        Else
            ' Server path mirrors the application path, but builds the option map from the
            ' server's own TransientObjects.
            If fastOpen Then
                Dim nameValueMap As NameValueMap = JobProcessor.JobData.InventorServer _
                    .TransientObjects.CreateNameValueMap()
                nameValueMap.Add("FastOpen", True)
                document =
                    JobProcessor.JobData.InventorServer.Documents.OpenWithOptions(
                        JobProcessor.JobData.EntityWorkFolderFullName, nameValueMap, True)
            Else
                document = JobProcessor.JobData.InventorServer _
                    .Documents.Open(JobProcessor.JobData.EntityWorkFolderFullName, True)
            End If
        End If

        Return document
    End Function

    ''' <summary>
    ''' Open current autocad document.
    ''' </summary>
    ''' <param name="jobProcessorAutocadBase">Current jobprocessor containing autocad job.</param>
    ''' <returns>Autocad document</returns>   
    Public Overloads Function OpenAutocadDocument(jobProcessorAutocadBase As JobProcessorExportAutocadBase) _
        As AcadDocument
        ' Passes the work-folder path explicitly. This gives the same result as leaving the
        ' optional path empty in the overload below.
        Return OpenAutocadDocument(jobProcessorAutocadBase.StartClassId,
                                   jobProcessorAutocadBase.VersionGatheringOption,
                                   JobProcessor.JobData.EntityWorkFolderFullName)
    End Function

    ''' <summary>
    ''' Open current autocad document.
    ''' </summary>
    ''' <param name="startAutocadClassId"></param>
    ''' <param name="versionGatheringOption"></param>
    ''' <param name="autocadDocumentFullname">Full name of autocad document</param>
    ''' <returns>Autocad document</returns>
    Public Overloads Function OpenAutocadDocument(Optional startAutocadClassId As String = "autocad.application",
                                                  Optional versionGatheringOption As Currency.VersionGatheringOption =
                                                                                        Currency.VersionGatheringOption.
                                                                                        Latest,
                                                  Optional autocadDocumentFullname As String = Nothing) As AcadDocument
        ' Download entity
        JobProcessor.JobData.DownloadEntity(versionGatheringOption, True)

        ' A null or empty path falls back to the entity's work-folder path after the download.
        ' Callers may pass another file instead.
        If String.IsNullOrEmpty(autocadDocumentFullname) Then _
      autocadDocumentFullname = JobProcessor.JobData.EntityWorkFolderFullName

        ' Open autocad document
        Dim autocadDoc = AutocadApplication(True, startAutocadClassId).Documents.Open(autocadDocumentFullname)
        ' Gives AutoCAD time to finish loading the document before a translation service touches
        ' it.
        ProcessService.ProcessEvents(6)

        Return autocadDoc
    End Function

#End Region

#Region "Support methods"

    ''' <summary>
    ''' Validates if current job should be processed by current jobprocessor
    ''' </summary>
    ''' <param name="jobProcessorBase">Jobprocessor</param>
    ''' <returns>True if the jobprocessor is configured with conditions to be processed.</returns>
    Public Function ValidateCommonCriterias(jobProcessorBase As JobProcessorBase) As Boolean
        ' Check if configuration is active
        If Not jobProcessorBase.IsActive Then Return False

        ' Value of the first job parameter keyed "JobProcessorKey". It stays empty or whitespace
        ' for jobs submitted without a key.
        Dim jobProcessorKey =
                JobProcessor.JobData.Job.Params.FirstOrDefault(Function(x) x.Key = "JobProcessorKey").Value

        ' Key-bound configurations accept only jobs whose key equals their JobKey, compared
        ' case-insensitively, so "ABC" matches "abc". Unbound configurations reject any job that
        ' carries a key: Return Nothing in a Boolean function yields False. A keyed job therefore
        ' reaches only the configuration it names.
        If jobProcessorBase.RunOnlyOnJobKey Then
            ' Check if current jobprocessors uniqeId is equal to jobs uniqeId parameter 'JobProcessorKey' if exist => true 
            If Not (Not String.IsNullOrWhiteSpace(jobProcessorKey) AndAlso jobProcessorKey.Equals(jobProcessorBase.JobKey, StringComparison.OrdinalIgnoreCase)) Then _
         Return False
        Else
            ' Check if current jobprocessor uniqeId parameter 'JobProcessorKey' exist => true 
            If Not String.IsNullOrWhiteSpace(jobProcessorKey) Then Return Nothing
        End If

        ' Check if job properties validates toward current export configuration
        If Not JobProcessor.JobData.VaultService.ValidateConditions(JobProcessor.JobData.Entity,
    jobProcessorBase.ConditionLists) Then Return False

        ' Reached only when the configuration is active, the key rule holds and the entity
        ' satisfies every condition list check done by VaultService.
        Return True
    End Function

    ''' <summary>
    ''' Disposes inventor instance.
    ''' <example>
    ''' If 'True' then Dispose Inventor Instance, 
    ''' else close all open inventor documents.
    ''' </example> 
    ''' </summary>
    Public Sub DisposeInventor()
        ' Passing False never starts Inventor. When nothing is cached the call just returns. The
        ' getter also writes Nothing into InventorService on the way.
        If InventorApplication(False) Is Nothing Then Return

        ' Closes the documents but keeps the Inventor instance cached for the next job, despite
        ' the summary wording.
        InventorApplication(False).Documents.CloseAll(False)
    End Sub

    ''' <summary>
    ''' Disposes autocad instance.
    ''' <example>
    ''' If 'True' then Dispose autocad instance, 
    ''' else close all open autocad documents.
    ''' </example>
    '''  </summary>   
    Public Sub DisposeAutoCad()
        ' Uses False so no AutoCAD is started just to clean up. The getter can still kill and
        ' reset a cached instance that no longer answers.
        If Not AutocadApplication(False, "autocad.application") Is Nothing AndAlso
     Not AutocadApplication(False, "autocad.application").Documents Is Nothing Then
            ' Documents are copied into a list first. Closing them while enumerating the live COM
            ' collection would change the collection during the loop.
            Dim openDocs As New List(Of AcadDocument)
            For Each _doc As AcadDocument In AutocadApplication(False, "autocad.application").Documents
                openDocs.Add(_doc)
            Next
            ' Close(False) closes each drawing without saving its changes.
            For Each _doc As AcadDocument In openDocs
                _doc.Close(False)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Initialize jobprocessor job.
    ''' </summary>
    ''' <exception cref="Exception">Throws exception if any part of the initialization fails.</exception>
    Public Sub InitializeJob()
        ' Checked before anything else. The configuration properties below call
        ' ActiveiToolsVaultProfile(True) and assume a profile exists.
        If Zalnomex.Extension.iTools.Services.ConfigurationService.ActiveiToolsVaultProfile(False) Is Nothing Then _
      Throw New Exception("No active iTools configuration, please configure iTools and resubmit job")

        ' Fails when the container returns no configuration for the job type. The next check
        ' covers configurations that exist but are all switched off.
        If ActiveJobProcessorConfigurations.IsNullOrEmpty Then _
   Throw New Exception("No jobprocessor configuration is made for current job, please configure iTools and resubmit job")

        ' Each configuration is cast to JobProcessorBase to read IsActive. Jobs with at least one
        ' active configuration pass.
        If ActiveJobProcessorConfigurations.All(Function(x) Not CType(x, JobProcessorBase).IsActive) Then _
      Throw New Exception("No active jobprocessor configuration is made for current job, please configure iTools and resubmit job")

        ' Sets the project file on Inventor Server only. The full Inventor application gets its
        ' project file when the InventorApplication getter first starts or attaches it.
        JobProcessor.JobData.SetInventorProjectFile(JobProcessor.JobData.InventorServer)
    End Sub

#End Region

#End Region

#Region "Private properties"

    ''' <summary>
    ''' Cached Inventor instance shared by every call on this object. Only the setter or a later
    ''' start replaces it.
    ''' </summary>
    Private WithEvents _inventorApplication As Inventor.Application

#End Region


#Region "Visibility overrides"

    ''' <summary>
    ''' Default indexed property: startIfNothing = True attaches to or launches Inventor when
    ''' nothing is cached. False returns the cached value, which may be Nothing.
    ''' </summary>
    Default Public Property InventorApplication(startIfNothing As Boolean) As Inventor.Application
        Get
            ' A cached instance is returned as is. Silent mode, window size and project file are
            ' applied only once, when the instance is first obtained.
            If _inventorApplication Is Nothing Then
                Try
                    If startIfNothing Then
                        Try
                            ' Prefers an Inventor already running on the machine over starting a
                            ' new one.
                            _inventorApplication =
                                CType(
                                    Runtime.InteropServices.Marshal.GetActiveObject(
                                        "Inventor.Application"), Inventor.Application)
                        Catch
                            ' Falls back to a new instance when none is running.
                            _inventorApplication =
                                CType(CreateObject("Inventor.Application"), Inventor.Application)
                            ' Showing a freshly created instance can fail while it is still
                            ' starting. The inner Catch pumps events once and the next line
                            ' retries, this time without protection.
                            Try
                                _inventorApplication.Visible = True
                            Catch ex As Exception
                                ProcessService.ProcessEvents(1)
                            End Try
                            _inventorApplication.Visible = True
                        End Try

                        ' Silent opertation
                        _inventorApplication.SilentOperation = True

                        ' Set size to current screen resolution
                        _inventorApplication.Width = Screen.PrimaryScreen.Bounds.Size.Width / 3
                        ' The window is sized to a third of the screen width and half its height,
                        ' e.g. 640 by 540 on a 1920 by 1080 screen.
                        _inventorApplication.Height = Screen.PrimaryScreen.Bounds.Size.Height / 2

                        ' Set project file
                        JobProcessor.JobData.SetInventorProjectFile(_inventorApplication)
                    End If
                Catch ex As Exception
                    ' Any failure while starting, showing, sizing or setting the project is
                    ' rethrown as one exception with the original message.
                    Throw New Exception($"Failed start inventor: {ex.Message}")
                End Try
            End If

            ' Set main application used by inventorservce
            JobProcessor.Instance.InventorService.InventorApplication = _inventorApplication
            ' Every Get, including calls with False, overwrites the service's application with the
            ' cached value, even when that value is Nothing.
            Return _inventorApplication
        End Get
        Set(ByVal Value As Inventor.Application)
            ' Replaces the cache directly. A value set here skips the silent mode, sizing and
            ' project setup done by the getter.
            _inventorApplication = Value
        End Set
    End Property

    '''  <param name="startIfNothing">
    '''    <para><see cref="System.Boolean"/></para>
    '''  </param>
    Private WithEvents _autocadApplication As AcadApplication

    ''' <summary>
    ''' Same caching pattern as InventorApplication, plus a health check and retries.
    ''' startAutocadClassId picks the COM ProgID used both to attach and to create.
    ''' </summary>
    Public Property AutocadApplication(startIfNothing As Boolean, Optional startAutocadClassId As String = "autocad.application") _
                As AcadApplication
        Get
            ' Setting Visible serves as a liveness probe. If the cached AutoCAD no longer answers,
            ' its process is killed and the cache cleared, so a start can follow.
            If Not _autocadApplication Is Nothing Then
                Try
                    _autocadApplication.Visible = True
                Catch ex As Exception
                    ' Kill process
                    ProcessService.KillAutocad()

                    ' Set instance to nothing
                    _autocadApplication = Nothing
                End Try

            End If

            ' Starting runs up to three steps: attach to a running instance, create a new one,
            ' then poll for an instance to appear.
            If _autocadApplication Is Nothing Then
                Try
                    If startIfNothing Then
                        Dim isStarted As Boolean = False
                        Try
                            ' GetObject with no path attaches to a running instance of the ProgID.
                            ' It raises an error when none is running.
                            _autocadApplication = GetObject(, startAutocadClassId)
                            _autocadApplication.Visible = True
                            isStarted = True
                        Catch
                            ' Give it time
                            ProcessService.ProcessEvents(3)
                        End Try

                        ' Create is skipped when attach returned an object but showing it failed.
                        ' In that case isStarted is still False, so the polling loop below runs.
                        If Not isStarted AndAlso _autocadApplication Is Nothing Then
                            Try
                                _autocadApplication =
                                    CType(CreateObject(startAutocadClassId), AcadApplication)
                                Try
                                    _autocadApplication.Visible = True
                                Catch ex As Exception
                                    ProcessService.ProcessEvents(3)
                                End Try
                                _autocadApplication.Visible = True
                                isStarted = True
                            Catch
                            End Try
                        End If

                        ' Polls up to 15 times, pausing between tries, until an instance can be
                        ' attached and shown.
                        If Not isStarted Then
                            For i As Integer = 1 To 15
                                Try
                                    _autocadApplication = GetObject(, startAutocadClassId)
                                    _autocadApplication.Visible = True
                                    Exit For
                                Catch
                                    ProcessService.ProcessEvents(3)
                                End Try
                            Next
                        End If

                        ' If all three steps failed the cache is still Nothing. This line then
                        ' throws, and the outer Catch kills AutoCAD and reports the failure.
                        _autocadApplication.Visible = True
                        ' Set windows size
                        Try
                            ' Places the window at the left edge of the lower half of the screen,
                            ' e.g. top 530 and height 520 on a 1080-pixel-high screen. Sizing
                            ' errors are ignored because they do not stop the job.
                            _autocadApplication.WindowLeft = 0
                            _autocadApplication.WindowTop = Screen.PrimaryScreen.Bounds.Size.Height / 2 - 10
                            _autocadApplication.Width = Screen.PrimaryScreen.Bounds.Size.Width / 3
                            _autocadApplication.Height = Screen.PrimaryScreen.Bounds.Size.Height / 2 - 20
                        Catch ex As Exception
                        End Try
                        ' Gives the started or attached AutoCAD time to settle before the caller
                        ' opens documents.
                        ProcessService.ProcessEvents(6)
                    End If
                Catch ex As Exception
                    ' Kills AutoCAD so a half-started process does not block the next attempt.
                    ProcessService.KillAutocad()
                    Throw New Exception("Failed to start AutoCAD: " & ex.Message)
                End Try
            End If

            ' Returns Nothing when startIfNothing is False and no live instance is cached, and
            ' callers such as DisposeAutoCad check for that.
            Return _autocadApplication
        End Get
        Set(value As AcadApplication)
            _autocadApplication = value
        End Set
    End Property

#End Region

End Class
End Namespace
