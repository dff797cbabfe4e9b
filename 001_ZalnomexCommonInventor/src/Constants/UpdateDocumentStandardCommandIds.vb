' Defines paired display and internal names for commands that update the standard of drawing,
' part, assembly and presentation documents, including in-context, recursive and batch forms. The
' display name is the text a user sees, while the internal name identifies the command and must be
' unique.
Namespace Constants
	Public Class UpdateDocumentStandardCommandIds
		Public Const UpdateDrawingDocumentStandardDisplayName As String = "Update drawing document standard"
		Public Const UpdateDrawingDocumentStandardInternalName As String = "UpdateDrawingDocumentStandard"
		Public Const UpdateDrawingModelDocumentStandardDisplayName As String = "Update drawing document standard and model in first view"
		Public Const UpdateDrawingModelDocumentStandardInternalName As String = "UpdateDrawingDocumentStandardAndModelInFirstView"
		Public Const UpdatePartDocumentStandardDisplayName As String = "Update part document standard"
		Public Const UpdatePartDocumentStandardInternalName As String = "UpdatePartDocumentStandard"
		''' <summary>
		''' The in-context part command has the same display text as the plain part command above,
		''' so only its internal name tells the two apart.
		''' </summary>
		Public Const UpdatePartDocumentStandardInContextDisplayName As String = "Update part document standard"
		Public Const UpdatePartDocumentStandardInContextInternalName As String = "UpdatePartDocumentStandardInContext"
		Public Const UpdateAssemblyDocumentStandardDisplayName As String = "Update assembly document standard"
		Public Const UpdateAssemblyDocumentStandardInternalName As String = "UpdateAssemblyDocumentStandard"
		Public Const UpdateAssemblyDocumentStandardInContextDisplayName As String = "Update assembly document standard"
		''' <summary>
		''' The constant name begins with an accented letter, so any reference must spell it exactly
		''' that way; its value uses plain letters.
		''' </summary>
		Public Const ÚpdateAssemblyDocumentStandardInContextInternalName As String = "UpdateAssemblyDocumentStandardInContext"
		''' <summary>
		''' In the recursive pairs, as in the in-context pairs, the plain and in-context forms share
		''' display text and differ only in their internal names.
		''' </summary>
		Public Const UpdateAssemblyDocumentStandardRecurceDisplayName As String = "Update assembly document standard + recurse"
		Public Const UpdateAssemblyDocumentStandardRecurceInternalName As String = "UpdateAssemblyDocumentStandardRecurse"
		Public Const UpdateAssemblyDocumentStandardRecurceInContextDisplayName As String = "Update assembly document standard + recurse"
		Public Const UpdateAssemblyDocumentStandardRecurceInContextInternalName As String = "UpdateAssemblyDocumentStandardRecurseInContext"
		Public Const UpdatePresentationDocumentStandardDisplayName As String = "Update presentation document standard"
		Public Const UpdatePresentationDocumentStandardInternalName As String = "UpdatePresentationDocumentStandard"
		Public Const UpdateDocumentStandardBatchDisplayName As String = "Update document standard - batch"
		Public Const UpdateDocumentStandardBatchInternalName As String = "UpdateDocumentStandardBatch"
	End Class
End Namespace
