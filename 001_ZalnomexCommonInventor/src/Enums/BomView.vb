' Lists three view choices numbered from zero in declaration order, so Structured is 1 and
' ModelData is 2.
Namespace Enums
    Public Enum BomView
        PartsOnly
        Structured
        ModelData
    End Enum
End Namespace
