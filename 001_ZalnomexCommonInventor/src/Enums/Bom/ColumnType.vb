' Declares a single-member column type enumeration; its only value, Inventor, equals 0.
Namespace Enums.Bom
  Public Enum ColumnType
    Inventor
  End Enum
End Namespace
