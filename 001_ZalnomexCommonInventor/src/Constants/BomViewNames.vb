' Names BOM views as string constants; ModelData holds the text "Unnamed".
Namespace Constants
Public Class BomViewNames
    Public Const [PartsOnly] As String = "Parts Only"
    Public Const [Structured] As String = "Structured"
    Public Const ModelData As String = "Unnamed"
End Class
End Namespace
