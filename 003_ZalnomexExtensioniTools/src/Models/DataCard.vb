' Models one data card: a named configuration with a lock flag, a tab list and the entity classes
' it applies to. The Tabs getter creates an empty list on first read, and the setter passes any
' non-Nothing list through ConfigurationService before raising the change notification.
Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Extension.iTools.Services

Namespace Models

	Public Class DataCard
		Inherits ConfigurationBase

#Region "Properties"
		Public Property Locked As Boolean

		Private WithEvents _tabs As ObservableCollection(Of Object)

		Public Property Tabs As ObservableCollection(Of Object)
			Get
				If _tabs Is Nothing Then
					_tabs = New ObservableCollection(Of Object)
				End If
				Return _tabs
			End Get
			Set(value As ObservableCollection(Of Object))
				' The comparison goes through the getter, so assigning the same list instance
				' returns early without conversion or notification.
				If Object.Equals(Tabs, value) Then
					Return
				End If
				_tabs = value
				If _tabs IsNot Nothing Then
					_tabs = ConfigurationService.ToCommoniToolsConfigurations(_tabs)
				End If
				OnPropertyChanged(NameOf(Tabs))
			End Set
		End Property

		Public Property EntityClasses As ObservableCollection(Of EntityClass)
#End Region

#Region "Constructors"
		Public Sub New(name As String)
			MyBase.New(name)
			EntityClasses = New ObservableCollection(Of EntityClass)
		End Sub
#End Region
	End Class
End Namespace
