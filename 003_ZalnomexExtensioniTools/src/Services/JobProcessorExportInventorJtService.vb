' Configures JT export through the Inventor JT translator add-in. Only the translator id and the
' Options map are supplied here; the base class's SaveCopy passes that map, together with the
' context and data medium, to the translator. The map is built once, on first read, from the JT
' configuration and then cached. Building it may also write a temporary .ini file.
Imports Inventor
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Models
Imports System.IO
Imports System.Text

Namespace Services
    Public Class JobProcessorExportInventorJtService
        Inherits JobProcessorExportInventorModelServiceBase

        ''' <summary>
        ''' Used by the base TranslatorAddIn property to look up the add-in, in Inventor or in
        ''' InventorServer depending on UseInventor.
        ''' </summary>
        Public Overrides ReadOnly Property TranslatorAddInId As String
            Get
                Return "{16625A0E-F58C-4488-A969-E7EC4F99CACD}"
            End Get
        End Property

        Public Shadows ReadOnly Property JobConfiguration As JobProcessorExportInventorJt
            Get
                Return DirectCast(MyBase.JobConfiguration, JobProcessorExportInventorJt)
            End Get
        End Property

        ''' <summary>
        ''' Refers to the same NameValueMap object that the base class created and cached. Entries
        ''' added below therefore land in the one map the base SaveCopy reads.
        ''' </summary>
        Private Overloads Property _options As NameValueMap

        Public Overrides Property Options As NameValueMap
            Get
                If _options Is Nothing Then
                    ' Starts from the map the base class creates empty and adds the JT-specific
                    ' keys to it.
                    _options = MyBase.Options
                    _options.Value("Work Plane Export") = JobConfiguration.WorkPlaneExport
                    _options.Value("Work Axes Export") = JobConfiguration.WorkAxesExport
                    _options.Value("Work Point Export") = JobConfiguration.WorkPointExport
                    _options.Value("IncludeSketches") = JobConfiguration.IncludeSketches
                    _options.Value("Version") = JobConfiguration.Version


                    ' When a config path is given, its value is written as the text of a .ini file
                    ' in a fresh temp directory, named after the export file. For example, a
                    ' target 'Shaft.ipt.jt' gives 'Shaft.ipt.jt.ini'. That file's path is what the
                    ' translator receives.
                    If Not String.IsNullOrWhiteSpace(JobConfiguration.ConfigFilePath) Then
                        _options.Value("ConfigFileEnabled") = True
                        Dim iniFileName As String = System.IO.Path.Combine(Zalnomex.Common.Services.FileService.CreateTempDir(), String.Format("{0}.ini", System.IO.Path.GetFileName(TargetFileFullName)))
                        ' UTF-8 without a byte order mark, so the file starts directly with its
                        ' text.
                        Dim encoding As New UTF8Encoding(False)

                        System.IO.File.WriteAllText(iniFileName, JobConfiguration.ConfigFilePath, encoding)

                        _options.Value("ConfigFilePath") = iniFileName
                    End If

                    ' Maps the enum to the translator codes 0, 1 and 2. Any other value leaves
                    ' OutputFileType unset in the map.
                    Select Case JobConfiguration.OutputFileType
                        Case JtExportOutput.BrepAndFacets
                            _options.Value("OutputFileType") = 0
                        Case JtExportOutput.BrepOnly
                            _options.Value("OutputFileType") = 1
                        Case JtExportOutput.FacetsOnly
                            _options.Value("OutputFileType") = 2
                    End Select

                    ' XTBrep is set only for XTBrep and is otherwise left out of the map.
                    If JobConfiguration.XTBrep = JtExportBredType.XTBrep Then
                        _options.Value("XTBrep") = True
                    End If

                    _options.Value("FileStructure") = JobConfiguration.FileStructure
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
    End Class

End Namespace
