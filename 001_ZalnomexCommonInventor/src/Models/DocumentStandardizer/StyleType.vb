' Wraps one Inventor style type, defaulting to a fixed enum value.
Namespace Models.DocumentStandardizer
    Public Class StyleType
        Public Property [Type]() As Global.Inventor.StyleTypeEnum = CType(71437, Global.Inventor.StyleTypeEnum)
    End Class
End Namespace
