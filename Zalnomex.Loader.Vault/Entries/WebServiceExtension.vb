Imports Zalnomex.Loader.Vault

Namespace Zalnomex.Common.Extension.Entries
	''' <summary>
	''' Base of an extension's server entry: its command set registers its handlers with the server's
	''' events when it is created.
	''' </summary>
	Public Class WebServiceExtension
		Implements Entry

		Private Shared _instance As WebServiceExtension

		Public Shared ReadOnly Property Instance As WebServiceExtension
			Get
				Return _instance
			End Get
		End Property

		Public Property Loader As LoaderWebService

		Public Overridable Sub Load(ByRef loader As Object) Implements Entry.Load
			Me.Loader = CType(loader, LoaderWebService)
			_instance = Me
		End Sub
	End Class
End Namespace
