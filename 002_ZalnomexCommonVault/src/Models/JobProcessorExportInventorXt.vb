' Configures the Inventor x_t export job, whose result is attached as x_t.
Imports Zalnomex.Common.Vault.Enums

Namespace Models
	Public Class JobProcessorExportInventorXt
		Inherits JobProcessorExportInventorXbXtBase

#Region "Constructor"
		Public Sub New()
			MyBase.New("Inventor x_t", "Inventor.Create.x_t")
			AttachmentType = AttachmentType.x_t
		End Sub
#End Region

	End Class
End Namespace
