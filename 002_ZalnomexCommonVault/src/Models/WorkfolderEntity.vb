' Represents a local working-folder file, optionally tied to a Vault entity, with WPF icons for
' display in a list. Every constructor funnels into the FileInfo constructor. That constructor
' records the path, reads the write time and read-only flag when the file exists, and builds the
' state icon and the file-type icon.
Imports System.ComponentModel
Imports System.IO
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties
Imports Zalnomex.Common.Utils

Namespace Models
    Public Class WorkfolderEntity
        Implements INotifyPropertyChanged

        Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        Public Property Entity As IEntity
        Public Property FileInfo As FileInfo
        Public Property LastWriteTime As Date
        Public Property IsReadOnly As Boolean
        Public Property IsSelected As Boolean
        Public Property FullName As String
        Public Property StateIcon As System.Windows.Media.Imaging.BitmapImage
        Public Property FileTypeIcon As System.Windows.Media.Imaging.BitmapImage

        ''' <summary>
        ''' A path-only item has no entity and no supplied icons, so it gets no state icon and takes
        ''' its type icon from the extension lookup.
        ''' </summary>
        Sub New(fileFullName As String)
            Me.New(Nothing, New System.IO.FileInfo(fileFullName))
        End Sub


        Public Sub New(ent As IEntity, fileFullName As String, Optional stateIcon As EntityStatusImageInfo = Nothing, Optional fileTypeIcon As System.Drawing.Icon = Nothing)
            Me.New(ent, New System.IO.FileInfo(fileFullName), stateIcon, fileTypeIcon)
        End Sub


        Sub New(ent As IEntity, fileInfo As FileInfo, Optional stateIcon As EntityStatusImageInfo = Nothing, Optional fileTypeIcon As System.Drawing.Icon = Nothing)

            Me.Entity = ent
            Me.FileInfo = fileInfo
            Me.FullName = Me.FileInfo.FullName

            ' For a missing file, LastWriteTime keeps the default Date value and IsReadOnly stays
            ' False.
            If System.IO.File.Exists(FullName) Then
                LastWriteTime = fileInfo.LastWriteTime
                IsReadOnly = fileInfo.IsReadOnly
            End If

            ' A supplied status image always wins; otherwise an entity gets its small shell state
            ' icon from VaultService, but only when the singleton exists.
            If ent IsNot Nothing AndAlso stateIcon Is Nothing Then
                If Not Zalnomex.Common.Vault.Services.VaultService.Instance Is Nothing Then
                    ' The fetched image and its Bitmap copy are both disposed after conversion to
                    ' a BitmapImage.
                    Using img As System.Drawing.Image = Zalnomex.Common.Vault.Services.VaultService.Instance.GetEntityStateIcon(ent, Autodesk.DataManagement.Client.Framework.Currency.ShellIconSize.Small), bmp As New System.Drawing.Bitmap(img)
                        Me.StateIcon = bmp.ToBitmapImage()
                    End Using
                End If
            ElseIf stateIcon IsNot Nothing Then

                ' The supplied status info is used even when no entity was given.
                Using img As System.Drawing.Image = stateIcon.GetImage(), bmp As New System.Drawing.Bitmap(img)
                    Me.StateIcon = bmp.ToBitmapImage()
                End Using
            End If

            If fileTypeIcon IsNot Nothing Then
                ' Only the converted bitmap is disposed here; the caller's Icon is left alone.
                Using bmp As System.Drawing.Bitmap = fileTypeIcon.ToBitmap()
                    Me.FileTypeIcon = bmp.ToBitmapImage()
                End Using
            Else
                ' Any exception from the shell lookup is swallowed, leaving FileTypeIcon Nothing,
                ' so an item is still built when no icon can be resolved.
                Try
                    ' The lookup is keyed by the extension with its dot, such as ".ipt", so files
                    ' sharing an extension share the same icon.
                    Using extIcon As System.Drawing.Icon = Zalnomex.Common.Services.ImageService.GetIconForExtension(System.IO.Path.GetExtension(FullName), Zalnomex.Common.Enums.ShellIconSize.SmallIcon)
                        If extIcon IsNot Nothing Then
                            Using bmp As System.Drawing.Bitmap = extIcon.ToBitmap()
                                Me.FileTypeIcon = bmp.ToBitmapImage()
                            End Using
                        End If
                    End Using
                Catch ex As Exception
                End Try
            End If

        End Sub
    End Class
End Namespace
