' Names the arguments of an insert-file context as string constants, one per option, such as BOM
' structure or top-level document.
Namespace Constants
Public Class InsertFileContextArgumentNames
    Public Const BOMStructure As String = "BOMStructure"
    Public Const VirtualComponent As String = "VirtualComponent"
    Public Const ConstrainSketchPlane As String = "ConstrainSketchPlane"
    Public Const TopLevelDocument As String = "TopLevelDocument"
End Class
End Namespace
