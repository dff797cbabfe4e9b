' Holds the single command category name as a shared string constant.
Namespace Constants
Public Class CommandCategoryNames
    Public Const FWxContextMenuCategory As String = "FWxContextMenuCategory"
End Class
End Namespace
