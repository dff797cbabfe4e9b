Imports Zalnomex.Loader.Vault

Namespace Zalnomex.Common.Extension.Entries
	''' <summary>
	''' Base of an extension's explorer entry. Load keeps the loader and makes this the current
	''' instance, so the entry's command set reaches both while it is built.
	''' </summary>
	Public Class VaultExplorer
		Implements Entry

		Private Shared _instance As VaultExplorer

		Public Shared ReadOnly Property Instance As VaultExplorer
			Get
				Return _instance
			End Get
		End Property

		Public Property Loader As LoaderExplorer

		Public Overridable Sub Load(ByRef loader As Object) Implements Entry.Load
			Me.Loader = CType(loader, LoaderExplorer)
			_instance = Me
		End Sub
	End Class
End Namespace
