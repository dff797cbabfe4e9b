Imports System.ComponentModel
Imports System.Windows
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports PropertyChanged
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels

    ''' <summary>
    ''' Holds an image as raw bytes, plus a display size, for a view to bind to. Initialize fills
    ''' Image from one property of a Vault entity. It uses the property value the caller passes in,
    ''' or otherwise asks the shared VaultService for it.
    ''' </summary>
    Public Class PropertyImageViewModel
        Implements INotifyPropertyChanged

        Public Sub New()

        End Sub

        Public Property Image As Byte()

        ''' <summary>
        ''' Width and Height both start at 200 until a caller sets them; Initialize never changes
        ''' them.
        ''' </summary>
        Public Property Width As Int32 = 200

        Public Property Height As Int32 = 200

        ''' <summary>
        ''' Defaults to the shared VaultService.Instance. Initialize reads through this property, so
        ''' any replacement must happen before Initialize is called.
        ''' </summary>
        Public Property VaultService As VaultService = VaultService.Instance

        Public Sub Initialize(vaultPropertyCheckbox As PropertyImage, ent As IEntity, propertyName As String, inputValidationRule As InputValidationRule, propInst As Autodesk.Connectivity.WebServices.PropInst)

            If ent IsNot Nothing Then

                ' A value passed in skips the server lookup.
                If propInst Is Nothing Then
                    propInst = Me.VaultService.GetPropertyValue(ent, propertyName)
                End If

                ' A lookup that returns Nothing leaves Image as it was.
                If propInst IsNot Nothing Then
                    If propInst.Val IsNot Nothing Then
                        ' Throws if the value is not a byte array. A missing entity or an empty
                        ' value leaves Image unchanged.
                        Me.Image = CType(propInst.Val, Byte())
                    End If
                End If

            End If

        End Sub

#Region "Implements"

        ''' <summary>
        ''' Declared to satisfy INotifyPropertyChanged; no code in this class raises it directly.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region

    End Class

End Namespace
