' Enumerates seven command kinds whose implicit values run 0 to 6 in declaration order, so
' reordering members shifts their numbers.
Namespace Enums.DocumentStandardizer

  Public Enum CommandType
    UpdateAssemblyDocumentStandard
    UpdateAssemblyDocumentStandardRecurce
    UpdatePartDocumentStandard
    UpdatePresentationDocumentStandard
    UpdateDrawingDocumentStandard
    UpdateDrawingModelDocumentStandard
    UpdateDocumentStandardBatch
  End Enum

End Namespace
