' Configures the queue job group job, with no extra settings.
Imports System.Xml.Serialization

Namespace Models

	Public Class JobProcessorQueueJobGroup
		Inherits JobProcessorBase

#Region "Constructor"
		Public Sub New()
			MyBase.New("Queue jobgroup", "QueueJobGroup")

		End Sub
#End Region

	End Class
End Namespace
