Namespace Enums.DocumentStandardizer

#Region "Enums"
  ''' <summary>
  ''' Members take values 0 through 7 by position, so adding one anywhere but the end renumbers
  ''' every member after it.
  ''' </summary>
  Public Enum EntityType

    ''' <summary>Sketch symbol Entity type</summary>
    SketchedSymbol
    ''' <summary>Border Entity type</summary>
    Border
    ''' <summary>Title Entity type</summary>
    Title
    ''' <summary>Sheet Entity type</summary>
    Sheet
    ''' <summary>OleEntity type</summary>
    Ole
    ''' <summary>ilogicCode Entity type</summary>
    IlogicCode
    ''' <summary>vbaCode Entity type</summary>
    VbaCode
    ''' <summary>Stress analysis Entity type</summary>
    StressAnalys
  End Enum
#End Region

End Namespace
