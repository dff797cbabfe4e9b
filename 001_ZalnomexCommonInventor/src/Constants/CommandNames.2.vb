Namespace Constants

    Partial Public Class CommandNames

    End Class

End Namespace
