' Serves as the base for Vault-backed drawing and parent entries, wrapping one Vault file. It
' reads the file's property values and a thumbnail image only when they are first requested. The
' thumbnail getter reads the properties, so the first thumbnail request can also trigger the Vault
' property query. The constructors only store the file.
Imports System.Drawing

Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities

Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Utils

Namespace Models
    Public MustInherit Class BillOfMaterialDrawingParentBase

        Private Property _vaultProperties As IEnumerable(Of PropInst)
        ''' <summary>
        ''' Fetches the values of every FILE property definition for the file's iteration. With no
        ''' service instance or a Nothing result, it caches an empty list, and that empty list is
        ''' kept and not queried again.
        ''' </summary>
        Public Property VaultProperties() As IEnumerable(Of PropInst)
            Get
                If _vaultProperties Is Nothing Then
                    _vaultProperties = Enumerable.Empty(Of PropInst)()
                    If VaultService.Instance IsNot Nothing Then
                        Dim vaultPropertyValues() As PropInst = VaultService.Instance.GetPropertyValues(VaultFile.ToFileIteration, VaultService.Instance.PropertyDefinitions("FILE").ToArray)?.ToArray
                        If vaultPropertyValues IsNot Nothing Then
                            _vaultProperties = vaultPropertyValues
                        End If
                    End If
                End If
                Return _vaultProperties
            End Get
            Set(value As IEnumerable(Of PropInst))
                _vaultProperties = value
            End Set
        End Property

        Private Property _vaultThumbnail As Image
        ''' <summary>
        ''' Built only when the file and its name are present, no image is cached yet, and a service
        ''' exists. The value of the Thumbnail property becomes a 200 by 200 image; if that property
        ''' is absent, every read returns Nothing.
        ''' </summary>
        Public Property VaultThumbnail() As Image
            Get
                If VaultFile IsNot Nothing AndAlso VaultFile.Name IsNot Nothing AndAlso _vaultThumbnail Is Nothing AndAlso VaultService.Instance IsNot Nothing Then

                    Dim object_ As Object = VaultProperties.FirstOrDefault(Function(x) x.ToSystemName = "Thumbnail")?.Val
                    If object_ IsNot Nothing Then
                        _vaultThumbnail = ImageService.ThumbnailToImage(object_, 200, 200)
                    End If
                End If
                Return _vaultThumbnail
            End Get
            Set(value As Image)
                _vaultThumbnail = value
            End Set
        End Property

        Public Property VaultFile As File

        Public Sub New(drawing As FileIteration)
            VaultFile = drawing
        End Sub

        Public Sub New(drawing As File)
            VaultFile = drawing
        End Sub

    End Class
End Namespace
