Imports Autodesk.Connectivity.WebServices

Namespace Models
	''' <summary>
	''' A queued job and the id of an entity it refers to.
	''' </summary>
	Public Class EntityIdJobRelation

		Public Property EntityId As Long

		Public Property Job As Job

		Public Sub New(entityId As Long, job As Job)
			Me.EntityId = entityId
			Me.Job = job
		End Sub

	End Class
End Namespace
