' Pairs a model's Vault file iteration with a drawing's file iteration, stored exactly as passed
' to the constructor.
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Enums

Namespace Models
    Public Class ModelDrawingMapping
        Public Property Model() As FileIteration

        Public Property Drawing() As FileIteration

        Public Sub New(modelFile As FileIteration, drawingFile As FileIteration)
            Me.Model = modelFile
            Me.Drawing = drawingFile
        End Sub
    End Class
End Namespace
