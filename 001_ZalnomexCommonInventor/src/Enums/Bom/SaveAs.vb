' Enumerates two save-as choices; with no explicit values, Xls is 0 and Dat is 1.
Namespace Enums.Bom
  Public Enum SaveAs
    Xls
    Dat
  End Enum
End Namespace
