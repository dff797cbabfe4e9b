' Carries a title block's name, prompted entries and text boxes in the same shape as
' SketchedSymbol, with both lists starting empty.
Imports System.Collections.Generic

Namespace Models.DocumentData
    Public Class TitleBlock
        Public Property Name() As String = String.Empty

        Public Property PromtedEntrys() As List(Of PromptedEntry) = New List(Of PromptedEntry)()

        Public Property TextBoxes() As List(Of TextBox) = New List(Of TextBox)()
    End Class
End Namespace
