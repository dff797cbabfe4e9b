Imports Autodesk.AutoCAD.Interop.Common
Imports Zalnomex.Common.Vault.Enums

Namespace Models
''' <summary>
''' Holds AutoCAD print settings on top of the base name and description, with both constructors
''' applying the same defaults that callers may then change.
''' </summary>
Public Class PrintConfigurationAutocad
    Inherits PrintConfigurationBase

    ''' <summary>
    ''' The name also serves as the description.
    ''' </summary>
    Public Sub New(name As String)
        ' Chains to the two-argument constructor so the defaults below apply here too.
        Me.New(name, name)
    End Sub

    Public Sub New(name As String, description As String)
        MyBase.New(name, description)

        'Defaults
        Borders = New List(Of Border)
        PaperName = "A3"
        PlotRotation = AcPlotRotation.ac0degrees
        PlotStyleTable = "acad.ctb"
        Scale = ScaleMode.BestFit
        PrintRange = PrintRange.Extents
        AutoRotate = True

    End Sub

    Public Property Borders As List(Of Border)
    Public Property PaperName As String
    ''' <summary>
    ''' Neither constructor sets this or PaperNamePortrait, so both stay Nothing until assigned.
    ''' </summary>
    Public Property PaperNameLandscape As String
    Public Property PaperNamePortrait As String
    Public Property PlotRotation As AcPlotRotation
    Public Property PlotStyleTable As String
    Public Property Scale As ScaleMode
    Public Property PrintRange As PrintRange
    Public Property AutoRotate As Boolean

End Class
End Namespace
