' Wraps a Vault entity as a file model that adds a WPF state icon to the type and information
' icons kept by the base Entity class. Each constructor hands the entity and icons to the base.
' When a GDI+ state image is supplied, the constructor converts it to a BitmapImage. When none is
' supplied, the StateIcon getter computes one on first read from the entity's file iteration and
' caches it in _stateIcon.
Imports System.Drawing
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Utils
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities

Namespace Models
    Public Class File
        Inherits Models.Entity

        Public Property VersionGatheringOption As Autodesk.DataManagement.Client.Framework.Vault.Currency.VersionGatheringOption

        Public Property StateIcon As System.Windows.Media.Imaging.BitmapImage
            Get
                ' The icon is loaded lazily and only for entities whose class server id is "FILE";
                ' for any other class it stays Nothing unless set explicitly.
                If _stateIcon Is Nothing AndAlso Entity.EntityClass.ServerId = "FILE" Then
                    _stateIcon = Me.Entity.ToFileIteration().StateIcon()
                End If

                Return _stateIcon
            End Get
            Set(value As System.Windows.Media.Imaging.BitmapImage)
                ' Comparing through the getter can trigger the lazy load first; an equal value
                ' leaves the cache untouched.
                If Object.Equals(StateIcon, value) Then
                    Return
                End If

                _stateIcon = value
            End Set
        End Property
        Private Property _stateIcon As System.Windows.Media.Imaging.BitmapImage


        Sub New(entity As IEntity)
            MyBase.New(entity)
        End Sub

        Sub New(entity As IEntity, typeIcon As Image)
            MyBase.New(entity, typeIcon)
        End Sub

        Sub New(entity As IEntity, typeIcon As Image, stateIcon As Image)
            MyBase.New(entity, typeIcon)

            If stateIcon IsNot Nothing Then
                ' The image is copied into a new Bitmap for conversion, and only that copy is
                ' disposed; the caller's stateIcon image stays alive.
                Using stateBitmap As New Bitmap(stateIcon)
                    _stateIcon = stateBitmap.ToBitmapImage()
                End Using
            End If
        End Sub

        Sub New(entity As IEntity, typeIcon As Image, stateIcon As Image, informationIcon As Image)
            MyBase.New(entity, typeIcon, informationIcon)

            If stateIcon IsNot Nothing Then
                Using stateBitmap As New Bitmap(stateIcon)
                    _stateIcon = stateBitmap.ToBitmapImage()
                End Using
            End If
        End Sub

        Sub New(entity As IEntity, typeIcon As Image, stateIcon As Image, informationIcon As Image, buildItem As Boolean)
            MyBase.New(entity, typeIcon, informationIcon)

            If stateIcon IsNot Nothing Then
                Using stateBitmap As New Bitmap(stateIcon)
                    _stateIcon = stateBitmap.ToBitmapImage()
                End Using
            End If
        End Sub

    End Class
End Namespace
