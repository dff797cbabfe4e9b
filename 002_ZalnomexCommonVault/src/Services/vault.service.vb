' Reads Vault property values and turns them into images: status icons, entity icons, thumbnails,
' category glyphs and custom-entity icons. It also lists local files for a folder. Every Vault
' lookup goes through the class's Connection and the PropertyDefinitionsVdf lookup keyed by system
' property name. Batch methods request one property for many entities in a single
' GetPropertyValues call and return a dictionary keyed by entity. The single-entity methods make
' the same request for one entity. The folder scan is plain file-system work with name and
' attribute filters.
Imports System.IO
Imports System.Windows
Imports System.Windows.Interop
Imports System.Windows.Media.Imaging
Imports Autodesk.Connectivity.Explorer.Extensibility
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Currency
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Resources
Imports Zalnomex.Common.Utils
Imports ConfigurationService = Zalnomex.Common.Services.ConfigurationService
Imports DocumentService = Zalnomex.Common.Vault.Services.DocumentService
Imports FileService = Zalnomex.Common.Services.FileService
Imports ImageService = Zalnomex.Common.Services.ImageService
Imports WindowService = Zalnomex.Common.Services.WindowService
Imports System.Windows.Forms
Imports System.Windows.Forms.VisualStyles

Namespace Services
    Partial Public Class VaultService

        ''' <summary>
        ''' One batched request for the VaultStatus property with no settings, so icons come at the
        ''' default size; each result is projected to an (entity, status image) tuple and copied to
        ''' an array.
        ''' </summary>
        Public Function GetEntityStates(ents As IEnumerable(Of IEntity)) As IEnumerable(Of (IEntity, EntityStatusImageInfo))
            Dim propertyResults = Connection.PropertyManager.GetPropertyValues(ents, {PropertyDefinitionsVdf("File!VaultStatus")}, Nothing)
            Dim results = propertyResults.GetValues.Select(Function(x) (x.Entity, CType(x.Value, EntityStatusImageInfo)))
            Return results.ToArray
        End Function

        Public Function GetCategoryIcon(category As EntityCategory, entityClassId As String) As Drawing.Image
            ' If no category of that class matches the id, FirstOrDefault yields Nothing. The
            ' overload then fails on category.Id inside its Try and returns the generic fallback
            ' icon.
            Return GetCategoryIcon(Categories(entityClassId).FirstOrDefault(Function(c) c.Id = category.Id))
        End Function

        Public Function GetCategoryIcon(category As Cat) As Drawing.Image
            Try
                Dim foundCategory = Connection.CategoryManager.FindCategory(category.Id)
                Return Connection.CategoryManager.GetCategoryGlyph(foundCategory).GetImage()
            Catch ex As Exception
                Return Icons.View_Options_16x16
            End Try
        End Function

        Public Function GetEntityStateIcon(ent As IEntity, Optional iconSize As Autodesk.DataManagement.Client.Framework.Currency.ShellIconSize = Autodesk.DataManagement.Client.Framework.Currency.ShellIconSize.Small) As Drawing.Image
            Dim propertySettings As New PropertyValueSettings()
            ' The icon size is keyed by the same property name that is requested below, so the two
            ' strings must stay equal.
            propertySettings.SetPropertyIconSize("File!VaultStatus", iconSize)
            Dim retImg As EntityStatusImageInfo = Connection.PropertyManager.GetPropertyValues(
                ent.ToSingleArray,
                {PropertyDefinitionsVdf("File!VaultStatus")},
                propertySettings
                ).GetValue(ent, PropertyDefinitionsVdf("File!VaultStatus"))

            ' The null-conditional call returns Nothing when the entity has no status value.
            Return retImg?.GetImage
        End Function

        Public Function GetEntityStateInfo(ents As IEnumerable(Of IEntity), Optional iconSize As Autodesk.DataManagement.Client.Framework.Currency.ShellIconSize = Autodesk.DataManagement.Client.Framework.Currency.ShellIconSize.Small) As Dictionary(Of IEntity, PropertyValue)
            Dim propertySettings As New PropertyValueSettings()
            propertySettings.SetPropertyIconSize("File!VaultStatus", iconSize)
            ' GetValues for one definition gives a dictionary from entity to PropertyValue, which
            ' GetEntityStateIcons then filters.
            Dim result = Connection.PropertyManager.GetPropertyValues(
                ents,
                {PropertyDefinitionsVdf("File!VaultStatus")},
                propertySettings
                ).GetValues(PropertyDefinitionsVdf("File!VaultStatus"))
            Return result
        End Function

        Public Function GetEntityStateIcons(ents As IEnumerable(Of IEntity), Optional iconSize As Autodesk.DataManagement.Client.Framework.Currency.ShellIconSize = Autodesk.DataManagement.Client.Framework.Currency.ShellIconSize.Small) As Dictionary(Of IEntity, Drawing.Image)
            Dim propInfoDict = GetEntityStateInfo(ents, iconSize)
            ' Entries whose PropertyValue is Nothing are dropped, so the result can hold fewer
            ' keys than the input entities.
            Dim result = propInfoDict _
                .Where(Function(x) x.Value IsNot Nothing) _
                .ToDictionary(Function(x) x.Key, Function(y) CType(y.Value.Value, EntityStatusImageInfo).GetImage)
            Return result
        End Function

        Public Function GetEntityIcon(ent As IEntity, Optional iconSize As Autodesk.DataManagement.Client.Framework.Currency.ShellIconSize = Autodesk.DataManagement.Client.Framework.Currency.ShellIconSize.Small) As Drawing.Image
            Dim propertySettings As New PropertyValueSettings()
            propertySettings.SetPropertyIconSize("EntityIcon", iconSize)
            Dim retImg As ImageInfo = Connection.PropertyManager.GetPropertyValues(
                ent.ToSingleArray,
                {PropertyDefinitionsVdf("EntityIcon")},
                propertySettings
                ).GetValue(ent, PropertyDefinitionsVdf("EntityIcon"))

            Return retImg.GetImage
        End Function

        Public Function GetEntityIcons(ents As IEnumerable(Of IEntity), Optional iconSize As Autodesk.DataManagement.Client.Framework.Currency.ShellIconSize = Autodesk.DataManagement.Client.Framework.Currency.ShellIconSize.Small) As Dictionary(Of IEntity, Drawing.Image)
            Dim propertySettings As New PropertyValueSettings()
            propertySettings.SetPropertyIconSize("EntityIcon", iconSize)
            Dim propDict = Connection.PropertyManager.GetPropertyValues(
                ents,
                {PropertyDefinitionsVdf("EntityIcon")},
                propertySettings
                ).GetValues(PropertyDefinitionsVdf("EntityIcon"))
            ' Each value is cast to ImageInfo and rendered, keyed by the same entity objects that
            ' were passed in.
            Dim result = propDict.ToDictionary(Function(x) x.Key, Function(y) CType(y.Value.Value, ImageInfo).GetImage)
            Return result
        End Function

        ''' <summary>
        ''' Get the thumbnail for the specified file
        ''' </summary>
        Public Function GetThumbnail(ent As IEntity, Optional width As Long = 200, Optional height As Long = 200) As Drawing.Image
            ' entinfo stays Nothing for any entity class other than FILE or ITEM, so those classes
            ' go straight to the icon fallback.
            Dim entinfo = Nothing
            ' https://api-connectivity.readthedocs.io/en/latest/vault_api/Thumbnails.html?highlight=thumbnail%20property
            Select Case ent.EntityClass.ServerId
                Case "FILE"
                    entinfo = GetPropertyValue(ent, "Thumbnail")?.Val
                Case "ITEM"
                    entinfo = GetPropertyValue(ent, "Thumbnail")?.Val
            End Select

            If entinfo IsNot Nothing Then
                ' The Long sizes are narrowed with CInt, so the defaults of 200 become 200 pixels.
                Return ImageService.ThumbnailToImage(entinfo, CInt(width), CInt(height))
            Else
                ' Without thumbnail data, the entity icon is returned at shell thumbnail size;
                ' width and height are not applied here.
                Return GetEntityIcon(ent, Autodesk.DataManagement.Client.Framework.Currency.ShellIconSize.Thumbnail)
            End If
        End Function

        Public Function GetCustomEntityIcon(custEntDef As Autodesk.Connectivity.WebServices.CustEntDef) As System.Drawing.Icon
            ' Asks for the icons of a single definition id and takes the first returned byte
            ' array.
            Dim byteArr = Connection.WebServiceManager.CustomEntityService.GetCustomEntityDefinitionIcons({custEntDef.Id}).First()

            Using ms As New MemoryStream(byteArr.Bytes)
                Return New System.Drawing.Icon(ms)
            End Using
        End Function

        Public Shared Function GetApplicationIcon(application As IApplication) As BitmapImage
            Return application.Icon.ToBitmap.ToBitmapImage
        End Function

        Public Function GetFilesInFolder(
                folderPath As String,
                extensions As IEnumerable(Of String),
                includeOrExcludeExtensions As IncludeOrExclude
            ) As IEnumerable(Of FileInfo)

            ' The folder goes through FileService.CreateDir before DirectoryInfo enumerates it;
            ' GetFiles then walks every subfolder.
            FileService.CreateDir(folderPath, False)
            Dim dirInfo As New DirectoryInfo(folderPath)
            Dim files = dirInfo.GetFiles("*", SearchOption.AllDirectories) _
                .Where(Function(x)
                           ' Paths are upper-cased so each test ignores case. For example,
                           ' C:\Work\OldVersions\a.ipt is dropped because it contains
                           ' \OLDVERSIONS\. Files ending in .v, .lck or .bak and hidden files are
                           ' also removed.
                           Return Not x.FullName.ToUpper.Contains("\OLDVERSIONS\") AndAlso
                                Not x.FullName.ToUpper.EndsWith(".V") AndAlso
                                Not x.FullName.ToUpper.EndsWith(".LCK") AndAlso
                                       Not x.FullName.ToUpper.EndsWith(".BAK") AndAlso
                                       Not x.Attributes.HasFlag(FileAttributes.Hidden)
                       End Function)
            ' The Include branch applies only when the list has entries; Include with an empty
            ' list falls through to the final Return Nothing.
            If (includeOrExcludeExtensions = IncludeOrExclude.Include AndAlso extensions.Any) Then
                ' FileInfo.Extension keeps the leading dot and Contains ignores case, so the list
                ' needs entries such as ".ipt" in any case.
                Return files.Where(Function(x) extensions.Contains(x.Extension, StringComparer.OrdinalIgnoreCase)).ToArray
            ElseIf (includeOrExcludeExtensions = IncludeOrExclude.Exclude) Then
                ' With Exclude and an empty list, every filtered file is kept.
                Return files.Where(Function(x) Not extensions.Contains(x.Extension, StringComparer.OrdinalIgnoreCase)).ToArray
            ElseIf (includeOrExcludeExtensions = IncludeOrExclude.All) Then
                ' Unlike the other branches, All returns the lazy query, so the directory is
                ' scanned again each time the caller enumerates it.
                Return files
            End If
            ' Reached when Include is given an empty extension list, or for any enum value the
            ' branches above do not handle.
            Return Nothing
        End Function
    End Class
End Namespace
