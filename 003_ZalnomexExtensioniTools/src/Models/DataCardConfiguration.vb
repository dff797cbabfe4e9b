' Groups data cards under an Id; each new instance starts with an empty card list and a fresh GUID
' string as its Id.
Imports System.Collections.ObjectModel
Imports System.ComponentModel

Namespace Models
	Public Class DataCardConfiguration
		Implements INotifyPropertyChanged

		Public Property DataCards As ObservableCollection(Of DataCard)

		Public Property Id As String

		Public Sub New()
			DataCards = New ObservableCollection(Of DataCard)
			Id = Guid.NewGuid.ToString
		End Sub

		Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
	End Class
End Namespace
