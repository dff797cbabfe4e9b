' Abstract base that adds mesh export settings to the Inventor model export base: units, file
' structure (OneFile by default), resolution (Custom by default) and four numeric tolerances with
' preset defaults.
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Vault.Enums

Namespace Models
Public MustInherit Class JobProcessorExportInventorStlObjBase
   Inherits JobProcessorExportInventorModelBase
#Region "Properties"
   ''' <summary>
   ''' Has no initializer, so it starts at the enum's zero value.
   ''' </summary>
   Public Property ExportUnits As ExportUnits
   Public Property ExportFileStructure As ExportFileStructure = ExportFileStructure.OneFile
   Public Property Resolution As Resolution = Resolution.Custom
   Public Property SurfaceDeviation As Double = 60
   Public Property NormalDeviation As Double = 14
   Public Property MaxEdgeLength As Double = 100
   Public Property AspectRatio As Double = 21.5
#End Region

#Region "Ctor"
   Public Sub New(ByVal name As String, jobName As String)
      MyBase.New(name, jobName)
   End Sub
#End Region
End Class
End Namespace
