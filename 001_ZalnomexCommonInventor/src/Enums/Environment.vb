' Lists seven environment values from ZeroDoc = 0 through Presentation = 6, so ZeroDoc is the
' default.
Namespace Enums
  Public Enum Environment
    ZeroDoc
    Drawing
    Part
    PartContext
    Assembly
    AssemblyContext
    Presentation
  End Enum
End Namespace
