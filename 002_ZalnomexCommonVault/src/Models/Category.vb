' Holds a web-service category together with its client-side EntityCategory and an entity class
' id, and supplies an icon for display. The constructor gets the EntityCategory from the
' connection's CategoryManager. For Id -1 it builds one locally from the category name instead.
' The Icon getter later branches on that same -1 Id.
Imports System.Drawing
Imports System.Windows.Media.Imaging
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Utils
Imports Cat = Autodesk.Connectivity.WebServices.Cat
Imports EntityCategory = Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.EntityCategory

Namespace Models
Public Class Category

  Public Property VaultService As Services.VaultService = Services.VaultService.Instance
  Public Property CategoryName As String
  Public Property VaultCategory As EntityCategory
  Public Property AcwCategory As Cat
  Public Property EntityClassId As String
  Public Property Icon As BitmapImage
    Get
      ' The icon is built once and cached in _icon through the setter. A category with Id -1 is
      ' given the icon of the FILE category named "Base".
      If _icon Is Nothing Then
        If VaultCategory.ID <> -1 Then
          Dim categoryIcon = Me.VaultService.GetCategoryIcon(AcwCategory)
          Me.Icon = New Bitmap(categoryIcon).ToBitmapImage()
        Else
          Dim lAllCategories = Me.VaultService.Categories("FILE")
          Dim BaseCat As Cat = lAllCategories.FirstOrDefault(Function(x) x.Name = "Base")
          Dim baseIcon As Drawing.Image = Me.VaultService.GetCategoryIcon(BaseCat)
          Me.Icon = New Bitmap(baseIcon).ToBitmapImage
        End If
      End If

      Return _icon
    End Get
    Set(value As BitmapImage)
      _icon = value
    End Set
  End Property
  Private _icon As BitmapImage

  Public Sub New(category As Autodesk.Connectivity.WebServices.Cat, entityClassId As String)
    AcwCategory = category
    Me.EntityClassId = entityClassId
    Dim ventityCategory As EntityCategory
    If Not category.Id = -1 Then
      ventityCategory = Me.VaultService.Connection.CategoryManager.FindCategory(category.Id)
    Else
      ventityCategory = New EntityCategory(category.Id, Color.FromArgb(220, 220, 220), category.Name, category.[Name], "", Nothing,
                                           False, True)
    End If

    ' CategoryName is read from the resolved EntityCategory, not from the web-service category.
    CategoryName = ventityCategory.Name
    VaultCategory = ventityCategory

  End Sub


End Class
End Namespace
