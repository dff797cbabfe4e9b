' Enumerates six selection outcomes; None is last, valued 5, so an unset variable holds
' PartDocument, not None.
Namespace Enums
  Public Enum UserInputSelectedObjectType
    PartDocument
    AssemblyDocument
    DrawingDocument
    VirtualDocument
    Face
    None
  End Enum
End Namespace
