' Configures the Inventor x_b export job, whose result is attached as x_b.
Imports Zalnomex.Common.Vault.Enums

Namespace Models
	Public Class JobProcessorExportInventorXb
		Inherits JobProcessorExportInventorXbXtBase

#Region "Constructor"
		Public Sub New()
			MyBase.New("Inventor x_b", "Inventor.Create.x_b")
			AttachmentType = AttachmentType.x_b
		End Sub
#End Region

	End Class
End Namespace
