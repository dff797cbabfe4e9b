Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
	''' <summary>
	''' Offers the job types; picking one adds it to <see cref="Jobs"/> when a target list is set.
	''' </summary>
	Public Class JobAddControlViewModel
		Implements INotifyPropertyChanged

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		Public Property MainControl As JobAddControl

		''' <summary>
		''' Fresh jobs of every type.
		''' </summary>
		Public Property JobTypes As New ObservableCollection(Of JobBase)(Services.ConfigurationService.GetNewJobsList())

		''' <summary>
		''' The list a picked job is added to; Nothing only picks.
		''' </summary>
		Public Property Jobs As ObservableCollection(Of JobBase)

		Private _selectedJobType As JobBase
		Public Property SelectedJobType As JobBase
			Get
				Return _selectedJobType
			End Get
			Set(value As JobBase)
				_selectedJobType = value
				If value Is Nothing OrElse Jobs Is Nothing Then Return

				Jobs.Add(value)
				' The added job now belongs to the list, so fresh ones are offered for the next pick.
				_selectedJobType = Nothing
				JobTypes = New ObservableCollection(Of JobBase)(Services.ConfigurationService.GetNewJobsList())
			End Set
		End Property

		Public Sub New(mainControl As JobAddControl)
			Me.MainControl = mainControl
		End Sub

	End Class
End Namespace
