' Named group of iToolsConfiguration entries. The entries live in an ObservableCollection, so
' views bound to it see additions and removals. The constructor creates the collection before it
' sets the name, so a new instance never starts with Configurations as Nothing.
Imports System.Collections.ObjectModel
Imports System.ComponentModel

Namespace Models

    Public Class iToolsImportConfiguration
        Implements INotifyPropertyChanged

#Region "Events"

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region

#Region "Properties"

        Public Property Name As String
            Get
                Return _Name
            End Get
            Set(value As String)
                ' The comparison is ordinal and case-sensitive, so changing "abc" to "ABC" counts
                ' as a change and is stored.
                If String.Equals(_Name, value, StringComparison.Ordinal) Then
                    Return
                End If
                _Name = value
            End Set
        End Property
        Private _Name As String

        Public Property Configurations As ObservableCollection(Of iToolsConfiguration)
            Get
                Return _Configurations
            End Get
            Set(value As ObservableCollection(Of iToolsConfiguration))
                ' The collection type does not override Equals, so only the same instance counts
                ' as unchanged; a different collection with equal contents still replaces the
                ' current one.
                If Object.Equals(_Configurations, value) Then
                    Return
                End If
                _Configurations = value
            End Set
        End Property
        Private _Configurations As ObservableCollection(Of iToolsConfiguration)

#End Region

#Region "Constructors"

        Public Sub New(name As String)

            Me.Configurations = New ObservableCollection(Of iToolsConfiguration)

            Me.Name = name

        End Sub

#End Region

    End Class

End Namespace
