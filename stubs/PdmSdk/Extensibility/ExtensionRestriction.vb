' Stand-in for the PDM system's server/web services: a restriction a web-service extension puts on a change.
Namespace Autodesk.Connectivity.Extensibility.Framework

	''' <summary>Stops a change: names the object it concerns and says why.</summary>
	Public Class ExtensionRestriction

		Public Sub New(objectName As String, message As String)
			Me.ObjectName = objectName
			Me.Message = message
		End Sub

		Public ReadOnly Property ObjectName As String
		Public ReadOnly Property Message As String

		Public Overrides Function ToString() As String
			Return $"{ObjectName}: {Message}"
		End Function

	End Class

End Namespace
