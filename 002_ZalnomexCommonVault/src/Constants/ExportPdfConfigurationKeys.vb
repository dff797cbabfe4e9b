' Holds six key strings in underscore form; identifiers drop the underscores, so AllColorASBlack
' stands for "All_Color_AS_Black", keeping its capital "AS".
Namespace Constants
    Public Class ExportPdfConfigurationKeys
        Public Const AllColorASBlack As String = "All_Color_AS_Black"
        Public Const RemoveLineWeights As String = "Remove_Line_Weights"
        Public Const VectorResolution As String = "Vector_Resolution"
        Public Const SheetRange As String = "Sheet_Range"
        Public Const CustomBeginSheet As String = "Custom_Begin_Sheet"
        Public Const CustomEndSheet As String = "Custom_End_Sheet"

    End Class
End Namespace
