Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services

Namespace ViewModels
	''' <summary>
	''' Base of the file, folder and item comboboxes: the listed entities, the selection and a
	''' cache of the entries already built (with their icons), so an entity is fetched once.
	''' </summary>
	Public Class EntityComboboxBaseViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property VaultService As VaultService = VaultService.Instance

		''' <summary>
		''' Entries built so far, by the key the subclass chooses (an entity id or a search name).
		''' </summary>
		Public Property PreviousEntities As New Dictionary(Of Object, Entity())

		Public Property Entities As New ObservableCollection(Of Entity)

		Public Property SelectedEntity As Entity

		''' <summary>
		''' The iteration id of the selected entity (0 when none); setting it selects the listed
		''' entity with that id, or nothing.
		''' </summary>
		Public Property SelectedEntityId As Long
			Get
				Return If(SelectedEntity Is Nothing, 0L, SelectedEntity.Entity.EntityIterationId)
			End Get
			Set(value As Long)
				SelectedEntity = Entities.FirstOrDefault(Function(x) x.Entity.EntityIterationId = value)
			End Set
		End Property

		Public Property EntityNameVisible As Boolean = True

		Public Property EntityDisplayNameVisible As Boolean

	End Class
End Namespace
