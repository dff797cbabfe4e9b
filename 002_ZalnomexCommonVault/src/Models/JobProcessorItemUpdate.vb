' Configures the item update job, with no settings beyond the base ones.
Imports System.Xml.Serialization
Imports Zalnomex.Common.Vault.Enums

Namespace Models

	Public Class JobProcessorItemUpdate
		Inherits JobProcessorBase

#Region "Constructor"
		Public Sub New()
			MyBase.New("Item update", "Item.Update")

		End Sub
#End Region

	End Class
End Namespace
