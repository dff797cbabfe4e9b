' Publishes an Inventor model as a 3D PDF. Unlike the translator-based services, it overrides
' SaveCopy to pass the document and Options to the Automation object of an application add-in. The
' output path reaches that add-in through the FileOutputLocation option rather than through a data
' medium. Options is built once, on first read, and covers properties, an optional template
' downloaded from the vault, an attached STEP file, and design view representations for
' assemblies.
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Settings
Imports Inventor
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Utils
Imports System.IO

Namespace Services
    Public Class JobProcessorExportInventorPdf3dService
        Inherits JobProcessorExportInventorModelServiceBase

        Public Shadows ReadOnly Property JobConfiguration As JobProcessorExportInventorPdf3d
            Get
                Return DirectCast(MyBase.JobConfiguration, JobProcessorExportInventorPdf3d)
            End Get
        End Property

        ''' <summary>
        ''' Used by the base ApplicationAddIn property to find the add-in, in Inventor or in
        ''' InventorServer depending on UseInventor.
        ''' </summary>
        Public Overrides ReadOnly Property ApplicationAddInId As String
            Get
                Return "{3EE52B28-D6E0-4EA4-8AA6-C2A266DEBB88}"
            End Get
        End Property

        Private Overloads Property _options As NameValueMap

        Public Overrides Property Options As NameValueMap
            Get
                If _options Is Nothing Then
                    _options = MyBase.Options
                    ' ExportAllProperties wins. The explicit property list is sent only when that
                    ' flag is off and the list has at least one entry.
                    If JobConfiguration.ExportAllProperties Then
                        _options.Value("ExportAllProperties") = JobConfiguration.ExportAllProperties
                    ElseIf JobConfiguration.ExportProperties.Any Then
                        _options.Value("ExportProperties") = JobConfiguration.ExportProperties.ToArray


                    End If

                    ' Picks the first template whose path ends with the entity's extension,
                    ' compared in upper case. For example, entity 'Frame.iam' gives '.IAM', which
                    ' matches a template path ending in 'frame.iam'. With no match, the template
                    ' option is left out.
                    Dim templatePath As String = JobConfiguration.ExportTemplates.FirstOrDefault(Function(x) x.ToUpper.EndsWith(System.IO.Path.GetExtension(JobData.Entity.EntityName.ToUpper)))
                    If Not String.IsNullOrWhiteSpace(templatePath) Then
                        ' The template path is resolved to the latest file in the vault and
                        ' downloaded. The local copy's path is what the add-in receives.
                        Dim file As Autodesk.Connectivity.WebServices.File = JobData.VaultService.Connection.WebServiceManager.DocumentService.FindLatestFilesByPaths(New String() {templatePath}).FirstOrDefault
                        If file.Id <> -1 Then
                            Dim localFilePath As String = JobData.VaultService.DownloadFile(file.ToFileIteration).First.LocalPath.FullPath
                            _options.Value("ExportTemplate") = localFilePath
                        End If
                    End If

                    _options.Value("LimitToEntitiesInDVRs") = JobConfiguration.LimitToEntitiesInDvrs
                    _options.Value("ViewPDFWhenFinished") = False
                    ' Reading TargetFileFullName here resolves and caches the output path, so the
                    ' published PDF goes to the same file the rest of the job uses.
                    _options.Value("FileOutputLocation") = TargetFileFullName

                    _options.Value("GenerateAndAttachSTEPFile") = JobConfiguration.GenerateAndAttachStepFile

                    ' The STEP detail options are added only when an attached STEP file is
                    ' requested.
                    If JobConfiguration.GenerateAndAttachStepFile Then
                        _options.Value("ApplicationProtocolType") = JobConfiguration.StepFileOptions.ApplicationProtocolType
                        _options.Value("Author") = JobConfiguration.StepFileOptions.Author
                        _options.Value("Authorization") = JobConfiguration.StepFileOptions.Authorization
                        _options.Value("Description") = JobConfiguration.StepFileOptions.Description
                        _options.Value("Organization") = JobConfiguration.StepFileOptions.Organization
                        _options.Value("ExportFitTolerance") = JobConfiguration.StepFileOptions.ExportFitTolerance
                        _options.Value("IncludeSketches") = JobConfiguration.StepFileOptions.IncludeSketches
                    End If

                    _options.Value("VisualizationQuality") = JobConfiguration.VisualizationQuality

                    ' Design view options apply only to assemblies, judged by the entity name
                    ' ending in 'IAM'. That check is what allows the cast to AssemblyDocument
                    ' below.
                    If JobData.Entity.EntityName.ToUpper.EndsWith("IAM") Then
                        If JobConfiguration.ExportAllViews Then
                            Try


                                Dim views As New List(Of String)
                                With DirectCast(InventorDocument, AssemblyDocument)
                                    For Each view As DesignViewRepresentation In .ComponentDefinition.RepresentationsManager.DesignViewRepresentations
                                        ' With ExportAllViews, every representation except the one
                                        ' named 'Master' is listed. If that leaves none, the
                                        ' option is not set.
                                        If view.Name <> "Master" Then
                                            views.Add(view.Name)
                                        End If
                                    Next
                                End With

                                If views.Any Then
                                    _options.Value("ExportDesignViewRepresentations") = views.ToArray
                                End If
                            Catch ex As Exception
                                ' Any failure while reading the representation names surfaces as
                                ' an exception with this fixed message.
                                Throw New Exception("Failed read design view representation names for 'ExportViews' options")
                            End Try
                        Else
                            If JobConfiguration.ExportViews.Any Then
                                _options.Value("ExportDesignViewRepresentations") = JobConfiguration.ExportViews.ToArray
                            End If
                        End If
                    End If
                End If

                Return _options
            End Get
            Set(value As NameValueMap)
                _options = value
            End Set
        End Property

        Public Sub New(jobConfiguration As Object, jobData As JobData, inventorDocument As Document, activeModelStateName As String)
            MyBase.New(jobConfiguration, jobData, inventorDocument, activeModelStateName)


        End Sub

        ''' <summary>
        ''' Publish receives the full Options map. Reading Options here is what triggers the
        ''' template download and the output path resolution, if nothing read Options earlier.
        ''' </summary>
        Public Overrides Sub SaveCopy()
            ApplicationAddIn.Automation.Publish(InventorDocument, Options)
        End Sub
    End Class

End Namespace
