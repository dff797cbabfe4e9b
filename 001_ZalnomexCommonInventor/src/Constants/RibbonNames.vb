' Supplies ribbon identifier strings: one per Inventor document kind, one for when no document is
' open, and a fallback for unknown documents.
Namespace Constants
	Public Class RibbonNames
		Public Const ZeroDocId As String = "ZeroDoc"
		Public Const PartId As String = "Part"
		Public Const AssemblyId As String = "Assembly"
		Public Const DrawingId As String = "Drawing"
		Public Const PresentationId As String = "Presentation"
		Public Const iFeaturesId As String = "iFeatures"
		Public Const UnknownDocumentId As String = "UnknownDocument"
	End Class
End Namespace
