' Exports a sheet metal part's flat pattern to DXF by passing a configured export string to the
' component definition's DataIO. A flat pattern has to exist first. If it is missing, the part is
' unfolded when the configuration allows it, and otherwise an exception is thrown. Before the
' export string is written to the data medium's file name, its last semicolon-separated segment is
' rewritten to use the current culture's decimal separator.
Imports Inventor
Imports Zalnomex.Common.Vault.Models
Imports System.Globalization

Namespace Services

  Public Class JobProcessorExportInventorSheetMetalDxfService
    Inherits JobProcessorExportInventorModelServiceBase

    Public Shadows ReadOnly Property JobConfiguration As JobProcessorExportInventorSheetMetalDxf
      Get
        Return CType(MyBase.JobConfiguration, JobProcessorExportInventorSheetMetalDxf)
      End Get
    End Property

    Public Sub New(jobConfiguration As Object, jobData As JobData, inventorDocument As Document, activeModelStateName As String)
      MyBase.New(jobConfiguration, jobData, inventorDocument, activeModelStateName)
    End Sub

    Public Overrides Sub SaveCopy()

      Dim dataIO As DataIO = InventorDocument.ComponentDefinition.DataIO
      ' The double cast only succeeds for a part document whose definition is sheet metal, so
      ' other documents fail here before anything is exported.
      Dim sheetMetalComponentDefinition As SheetMetalComponentDefinition = CType(CType(InventorDocument, PartDocument).ComponentDefinition, SheetMetalComponentDefinition)
      If Not sheetMetalComponentDefinition.HasFlatPattern Then
        If JobConfiguration.UnfoldIfFlatPatternIsMissing Then
          Try
            sheetMetalComponentDefinition.Unfold()
          Catch e As Exception
            Throw New Exception($"Sheet metal part is missing a flat pattern for export to dxf, jobprocesor failed to unfold: {e.Message}")
          End Try
          ' Unfold can return without throwing and still leave no flat pattern, so the check is
          ' repeated.
          If Not sheetMetalComponentDefinition.HasFlatPattern Then
            Throw New Exception($"Sheet metal part is missing a flat pattern for export to dxf, jobprocesor failed to unfold")
          End If
        Else
          Throw New Exception($"Sheet metal part is missing a flat pattern for export to dxf")
        End If
      End If

      Dim exportString As String = JobConfiguration.ExportString.ToString()
      ' For "A;B;1.5" the last segment is "1.5". With no semicolon, the whole string is taken.
      Dim numberString As String = exportString.Split({CChar(";")}).Last()
      Dim converted As String
      If System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator = "," Then
        converted = numberString.Replace(".", ",")
      Else
        converted = numberString.Replace(",", ".")
      End If
      ' The prefix keeps everything up to and including the last semicolon. In a comma culture,
      ' "A;B;1.5" becomes "A;B;1,5", and only that last segment is changed.
      Dim fixedExportString As String = exportString.Substring(0, exportString.Length - numberString.Length) & converted
      dataIO.WriteDataToFile(fixedExportString, DataMedium.FileName)

    End Sub

  End Class
End Namespace
