Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Vault.Services

Namespace Models
	''' <summary>
	''' A menu of attachment collectors, shown on the entity classes checked in it.
	''' </summary>
	Public Class AttachmentCollectorMenuContainer
		Inherits MenuContainer

		Private Property _attachmentCollectors As ObservableCollection(Of Object)

		''' <summary>
		''' Never Nothing; an assigned collection is stored as ToCommonConfigurations returns it,
		''' so collectors read from JSON become their configuration classes.
		''' </summary>
		Public Property AttachmentCollectors As ObservableCollection(Of Object)
			Get
				If _attachmentCollectors Is Nothing Then _attachmentCollectors = New ObservableCollection(Of Object)
				Return _attachmentCollectors
			End Get
			Set(value As ObservableCollection(Of Object))
				If Object.Equals(AttachmentCollectors, value) Then Return
				_attachmentCollectors = value
				If _attachmentCollectors IsNot Nothing Then _attachmentCollectors = ConfigurationService.ToCommonConfigurations(_attachmentCollectors)
				OnPropertyChanged()
			End Set
		End Property

		Public Sub New(name As String)
			MyBase.New(name)
		End Sub

	End Class
End Namespace
