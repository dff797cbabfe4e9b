' Abstract configuration node that groups entity classes and carries a flag for deploying its menu
' as a pulldown.
Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Models

Namespace Models
Public MustInherit Class MenuContainer
	Inherits ConfigurationBase

	Public Sub New(name As String)
		MyBase.New(name)

	End Sub

	Public Property EntityClasses As ObservableCollection(Of EntityClass)
		Get

			Return _EntityClasses
		End Get
		Set(value As ObservableCollection(Of EntityClass))
			' Only replacing the whole collection notifies. DeployAsPulldownMenu is an auto
			' property and never notifies.
			If Object.Equals(EntityClasses, value) Then Return
			_EntityClasses = Value
			NotifyPropertyChanged

		End Set
	End Property
	Private _EntityClasses As New ObservableCollection(Of EntityClass)

	Public Property DeployAsPulldownMenu As Boolean = True

End Class
End Namespace
