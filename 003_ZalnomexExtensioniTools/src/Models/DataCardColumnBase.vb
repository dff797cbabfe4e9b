' Abstract base for data card columns, holding list bindings, condition lists, a width and the
' properties placed in the column. Both constructors start the binding and condition lists empty,
' and Width starts at 400. DataCardProperties is created empty on first read. Its setter converts
' an assigned list through ConfigurationService and then notifies.
Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Extension.iTools.Services

Namespace Models
	Public MustInherit Class DataCardColumnBase
		Inherits ConfigurationBase

#Region "Properties"
		Public Property ListBindings As ObservableCollection(Of ListBindingItem)
		Public Property ConditionLists As ObservableCollection(Of ConditionList)
		Public Property Width As Integer = 400

		Private WithEvents _dataCardProperties As ObservableCollection(Of Object)
		Public Property DataCardProperties As ObservableCollection(Of Object)
			Get
				If _dataCardProperties Is Nothing Then
					_dataCardProperties = New ObservableCollection(Of Object)
				End If
				Return _dataCardProperties
			End Get
			Set(value As ObservableCollection(Of Object))
				' ObservableCollection does not override Equals, so this compares references:
				' reassigning the same instance skips both conversion and notification.
				If Object.Equals(DataCardProperties, value) Then
					Return
				End If
				_dataCardProperties = value
				If _dataCardProperties IsNot Nothing Then
					' The property then holds whatever ToCommoniToolsConfigurations returns, not
					' necessarily the instance the caller passed.
					_dataCardProperties = ConfigurationService.ToCommoniToolsConfigurations(_dataCardProperties)
				End If
				OnPropertyChanged(NameOf(DataCardProperties))
			End Set
		End Property
#End Region

#Region "Constructors"
		Public Sub New()
			MyBase.new()
			ListBindings = New ObservableCollection(Of ListBindingItem)
			ConditionLists = New ObservableCollection(Of ConditionList)
		End Sub

		Public Sub New(name As String)
			MyBase.new(name)
			ListBindings = New ObservableCollection(Of ListBindingItem)
			ConditionLists = New ObservableCollection(Of ConditionList)

		End Sub
#End Region
	End Class
End Namespace
