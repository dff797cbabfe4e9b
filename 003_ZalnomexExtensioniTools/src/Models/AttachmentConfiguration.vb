Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Vault.Models

Namespace Models
    ''' <summary>
    ''' The attachment section of a profile: the collector menus and the validators.
    ''' </summary>
    Public Class AttachmentConfiguration
        Inherits ConfigurationBase

        Public Property AttachmentCollectorMenuContainers As New ObservableCollection(Of AttachmentCollectorMenuContainer)

        Private _attachmentValidators As ObservableCollection(Of Object)
        ''' <summary>
        ''' Validators of several kinds (AttachmentValidatorBase subclasses).
        ''' </summary>
        Public Property AttachmentValidators As ObservableCollection(Of Object)
            Get
                _attachmentValidators = ToConfigurations(_attachmentValidators)
                Return _attachmentValidators
            End Get
            Set(value As ObservableCollection(Of Object))
                _attachmentValidators = value
            End Set
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

    End Class
End Namespace
