' Holds four behavior class name strings, each value matching its member name.
Namespace Constants
Public Class BehaviorClassNames
    Public Const Category As String = "Category"
    Public Const UserDefinedProperty As String = "UserDefinedProperty"
    Public Const RevisionScheme As String = "RevisionScheme"
    Public Const LifeCycle As String = "LifeCycle"
End Class
End Namespace
