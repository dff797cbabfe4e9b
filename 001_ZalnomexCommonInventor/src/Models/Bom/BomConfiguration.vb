' Holds the options for building a BOM. By default it uses the structured view with "." as
' delimiter, an empty level of detail and no property sets, and every flag is off.
Imports Autodesk.Connectivity.WebServices
Imports Zalnomex.Common.Inventor.Enums
Namespace Models.Bom
  Public Class BomConfiguration

#Region " Public Properties "

    Public Property StructuredViewDelimiter As String = "."
    Public Property StructuredViewFirstLevelOnly As Boolean = False
    Public Property View As BomView = BomView.Structured
    Public Property IncludeThumbnail As Boolean = False
    Public Property IncludeDrawings As Boolean = False
    Public Property LevelOfDetail As String = String.Empty
    Public Property IgnoreErrorRows As Boolean = False
    ''' <summary>
    ''' Declared without a type, so this holds False as an Object.
    ''' </summary>
    Public Property ExcludePurchasedSubComponents = False
    Public Property PropertySets As Global.Inventor.PropertySets

#End Region

  End Class

End Namespace
