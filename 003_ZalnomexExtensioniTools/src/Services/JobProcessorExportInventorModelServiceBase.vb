' Base for exports of 3D models; it adds the active model state name and a lazily computed output
' path. TargetFileFullName is built either from the entity name plus the attachment type or from a
' naming scheme, and is then placed in a newly created temp directory. The result is cached, so
' later reads, such as the base DataMedium and the derived Options, see the same path.
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports System.IO

Namespace Services
    Public MustInherit Class JobProcessorExportInventorModelServiceBase
        Inherits JobProcessorExportInventorServiceBase

        Public Shadows ReadOnly Property JobConfiguration As JobProcessorExportInventorModelBase
            Get
                Return DirectCast(MyBase.JobConfiguration, JobProcessorExportInventorModelBase)
            End Get
        End Property

        ''' <summary>
        ''' Passed to the naming scheme so that the generated name can depend on the model state
        ''' being exported.
        ''' </summary>
        Public Property ActiveModelStateName As String

        Private Shadows Property _targetFileFullName As String

        Public Overrides Property TargetFileFullName As String
            Get
                ' A null, empty or whitespace value counts as unset. Assigning such a value
                ' through the setter makes the next read compute the path again.
                If String.IsNullOrWhiteSpace(_targetFileFullName) Then
                    Dim entityName As String = JobData.Entity.EntityName

                    If JobConfiguration.NamingScheme Is Nothing Then
                        ' Without a scheme, the attachment type is appended to the full entity
                        ' name. For example, 'Shaft.ipt' with a type rendering as 'stp' gives
                        ' 'Shaft.ipt.stp'.
                        _targetFileFullName = String.Format("{0}.{1}", entityName, JobConfiguration.AttachmentType)
                    Else
                        Dim parentEntity As IEntity = Nothing

                        ' The parent item is fetched from the vault only when some scheme item is
                        ' a parent-item property.
                        If JobConfiguration.NamingScheme.SchemeItems.Any(Function(x) TypeOf x Is NamingSchemeItemPropertyVaultParentItem) Then
                            parentEntity = JobData.VaultService.GetParentItemByJob(JobData.Job, True)
                        End If

                        _targetFileFullName = NamingSchemeService.GetNameByNameScheme(JobConfiguration.NamingScheme, String.Format("{0}.{1}", JobData.Entity, JobConfiguration.AttachmentType), JobData.Entity, parentEntity, ActiveModelStateName)
                    End If

                    ' Each computation creates a new temp directory, so the cached value is what
                    ' keeps every user of the path pointing at one file.
                    _targetFileFullName = Path.Combine(Zalnomex.Common.Services.FileService.CreateTempDir, String.Format("{0}", _targetFileFullName))
                End If


                Return _targetFileFullName
            End Get
            Set
                _targetFileFullName = value
            End Set
        End Property


        Public Sub New(jobConfiguration As Object, jobData As JobData, inventorDocument As Inventor.Document, activeModelStateName As String)
            MyBase.New(jobConfiguration, jobData, inventorDocument)
            Me.ActiveModelStateName = activeModelStateName
        End Sub

    End Class

End Namespace
