' Common base for exports that run inside Inventor; it holds the document to export and lazily
' creates the objects a translator needs. The translator add-in, application add-in, translation
' context, data medium and options map are each created on first read and then cached. They come
' from the full Inventor application when UseInventor is set, and from the InventorServer in
' JobData otherwise. The default SaveCopy passes the document, context, Options and data medium to
' the translator add-in. Derived classes either extend Options or replace SaveCopy.
Imports Inventor
Imports Zalnomex.Common.Extension
Imports Zalnomex.Common.Extension.Entries
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services

Namespace Services

    Public MustInherit Class JobProcessorExportInventorServiceBase

        Inherits JobProcessorExportServiceBase

        Public Property InventorDocument As Document

        ''' <summary>
        ''' Empty here; translator-based subclasses override it with their add-in id, which
        ''' TranslatorAddIn looks up on first read.
        ''' </summary>
        Public Overridable ReadOnly Property TranslatorAddInId As String

        Public Overridable ReadOnly Property ApplicationAddInId As String

        ''' <summary>
        ''' UseInventor on this configuration drives every choice below between Inventor and
        ''' InventorServer.
        ''' </summary>
        Public Overloads ReadOnly Property JobConfiguration As JobProcessorExportInventorBase
            Get
                Return DirectCast(MyBase.JobConfiguration, JobProcessorExportInventorBase)
            End Get
        End Property

        ''' <summary>
        ''' Comes from the process-wide JobProcessor instance, whereas InventorServer comes from
        ''' JobData.
        ''' </summary>
        Public ReadOnly Property InventorApplication As Application
            Get
                Return JobProcessor.Instance.InventorService.InventorApplication
            End Get
        End Property

        Public ReadOnly Property InventorServer As InventorServer
            Get
                Return JobData.InventorServer
            End Get
        End Property

        Private Overloads Property _translatorAddIn As TranslatorAddIn

        Public Property TranslatorAddIn As TranslatorAddIn
            Get
                ' The lookup happens once. Later changes to UseInventor or TranslatorAddInId do
                ' not affect the cached add-in unless the setter replaces it.
                If _translatorAddIn Is Nothing Then
                    If JobConfiguration.UseInventor Then
                        _translatorAddIn = InventorApplication.ApplicationAddIns.ItemById(TranslatorAddInId)
                    Else
                        _translatorAddIn = InventorServer.ApplicationAddIns.ItemById(TranslatorAddInId)
                    End If
                End If

                Return _translatorAddIn
            End Get
            Set(value As TranslatorAddIn)
                _translatorAddIn = value
            End Set
        End Property

        Private Overloads Property _applicationAddIn As ApplicationAddIn

        Public Property ApplicationAddIn As ApplicationAddIn
            Get
                If _applicationAddIn Is Nothing Then
                    If JobConfiguration.UseInventor Then
                        _applicationAddIn = InventorApplication.ApplicationAddIns.ItemById(ApplicationAddInId)
                    Else
                        _applicationAddIn = InventorServer.ApplicationAddIns.ItemById(ApplicationAddInId)
                    End If
                End If

                Return _applicationAddIn
            End Get
            Set(value As ApplicationAddIn)
                _applicationAddIn = value
            End Set
        End Property

        Private Overloads Property _context As TranslationContext

        Public Property Context As TranslationContext
            Get
                If _context Is Nothing Then
                    If JobConfiguration.UseInventor Then
                        _context = InventorApplication.TransientObjects.CreateTranslationContext()
                    Else
                        _context = JobData.InventorServer.TransientObjects.CreateTranslationContext()
                    End If
                    ' The context uses the file-browse I/O mechanism, matching the file-name-based
                    ' DataMedium below.
                    _context.Type = IOMechanismEnum.kFileBrowseIOMechanism
                End If

                Return _context
            End Get
            Set(value As TranslationContext)
                _context = value
            End Set
        End Property

        Private Overloads Property _dataMedium As DataMedium = Nothing

        Public Property DataMedium As DataMedium
            Get
                If _dataMedium Is Nothing Then
                    ' The choice here depends on UseInventor, as for the other objects.
                    If JobConfiguration.UseInventor Then
                        _dataMedium = InventorApplication.TransientObjects.CreateDataMedium
                    Else
                        _dataMedium = JobData.InventorServer.TransientObjects.CreateDataMedium
                    End If

                    ' Reading TargetFileFullName here fixes the translator's output file. If the
                    ' path is later changed through its setter, this cached medium keeps the old
                    ' name.
                    _dataMedium.FileName = TargetFileFullName
                End If

                Return _dataMedium
            End Get
            Set(value As DataMedium)
                _dataMedium = value
            End Set
        End Property

        Private Overloads Property _options As NameValueMap

        ''' <summary>
        ''' Derived overrides call this getter first and add their keys to the returned map, so the
        ''' map must exist before any option is set.
        ''' </summary>
        Public Overridable Property Options As NameValueMap
            Get
                If _options Is Nothing Then
                    If JobConfiguration.UseInventor Then
                        _options = InventorApplication.TransientObjects.CreateNameValueMap()
                    Else
                        _options = JobData.InventorServer.TransientObjects.CreateNameValueMap()
                    End If
                End If

                Return _options
            End Get
            Set(value As NameValueMap)
                _options = value
            End Set
        End Property

        Public Overrides Sub SaveCopy()
            ' Options is overridable, so this call receives the derived class's filled map. Any
            ' lazy property not yet read is created at this point.
            TranslatorAddIn.SaveCopyAs(InventorDocument, Context, Options, DataMedium)
        End Sub


        ''' <summary>
        ''' All later calls in this service export the document stored here.
        ''' </summary>
        Public Sub New(jobConfiguration As Object, jobData As JobData, inventorDocument As Document)
            MyBase.New(jobConfiguration, jobData)
            Me.InventorDocument = inventorDocument
        End Sub



    End Class

End Namespace
