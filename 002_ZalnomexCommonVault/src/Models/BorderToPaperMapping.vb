' Maps a border name to a paper name with a plot rotation and a plot style table. A new mapping
' defaults to border "A3", paper "A3", zero-degree rotation and "acad.ctb".
Imports System.Runtime.InteropServices.ComTypes
Imports Zalnomex.Common.Vault.Enums

Namespace Models
    Public Class BorderToPaperMapping
        Public Property Name As String
        Public Property Description As String
        Public Property BorderName As String = "A3"
        Public Property PaperName As String = "A3"
        Public Property PlotRotation As PlotRotation = PlotRotation.ac0degrees
        Public Property PlotStyleTable As String = "acad.ctb"

        ''' <summary>
        ''' Keeps every default and leaves Name and Description unset.
        ''' </summary>
        Public Sub New()

        End Sub

        Public Sub New(name As String)
            Me.Name = name
        End Sub

    End Class
End Namespace
