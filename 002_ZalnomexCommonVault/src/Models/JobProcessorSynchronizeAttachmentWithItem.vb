' Configures a job that synchronizes an attachment with its item. Two flags choose whether the
' revision and the state are carried over. Both flags default to False, and each raises change
' notification only on an actual change.
Imports System
Imports System.Xml.Serialization

Namespace Models

	Public Class JobProcessorSynchronizeAttachmentWithItem
		Inherits JobProcessorBase


#Region "Properties"
		''' <summary>
		''' Each flag is independent, so either, both or neither part can be synchronized.
		''' </summary>
		Public Property SynchronizeRevision As Boolean
			Set(ByVal value As Boolean)
				If _SynchronizeRevision = value Then Return
				_SynchronizeRevision = value
				OnPropertyChanged()
			End Set
			Get
				Return _SynchronizeRevision
			End Get
		End Property
		Private _SynchronizeRevision As Boolean

		Public Property SynchronizeState As Boolean
			Set(ByVal value As Boolean)
				If _SynchronizeState = value Then Return
				_SynchronizeState = value
				OnPropertyChanged()
			End Set
			Get
				Return _SynchronizeState
			End Get
		End Property
		Private _SynchronizeState As Boolean

#End Region

#Region "Constructor"
		Public Sub New()
			MyBase.New("Synchronize attachment with item", "SynchronizeAttachmentWithItem")

		End Sub
#End Region

	End Class
End Namespace
