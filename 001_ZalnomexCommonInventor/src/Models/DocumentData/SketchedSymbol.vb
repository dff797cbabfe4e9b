' Holds a sketched symbol's name with its prompted entries and named text box values. Both lists
' start empty rather than Nothing.
Imports System.Collections.Generic

Namespace Models.DocumentData
    Public Class SketchedSymbol
        Public Property Name() As String = String.Empty

        Public Property PromtedEntrys() As List(Of PromptedEntry) = New List(Of PromptedEntry)()

        Public Property TextBoxes() As List(Of TextBox) = New List(Of TextBox)()
    End Class


    ''' <summary>
    ''' Stores a name and value pair, which TitleBlock also uses.
    ''' </summary>
    Public Class TextBox
        Public Property Name() As String = String.Empty

        Public Property Value() As String = String.Empty
    End Class
End Namespace
