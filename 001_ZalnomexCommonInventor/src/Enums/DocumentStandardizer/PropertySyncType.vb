' Lists three sync directions valued 0 to 2, so an unset variable holds DrawingToModel.
Namespace Enums.DocumentStandardizer

  Public Enum PropertySyncType
    DrawingToModel
    ModelToDrawing
    Internal
  End Enum

End Namespace
