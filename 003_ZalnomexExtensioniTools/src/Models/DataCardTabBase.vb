Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Vault.Models

Namespace Models
    ''' <summary>
    ''' Base of a data card's tabs. A tab holds the columns (group boxes) of the card and is shown
    ''' only for entities that pass its condition lists.
    ''' </summary>
    Public MustInherit Class DataCardTabBase
        Inherits ConfigurationBase

#Region "Properties"
        Public Property ConditionLists As New ObservableCollection(Of ConditionList)

        Private _dataCardColumns As ObservableCollection(Of Object)
        ''' <summary>
        ''' Get never returns Nothing. Items read from JSON are turned into their column classes
        ''' on both get and set: Json.NET fills the list the getter returns without calling the
        ''' setter.
        ''' </summary>
        Public Property DataCardColumns As ObservableCollection(Of Object)
            Get
                If _dataCardColumns Is Nothing Then
                    _dataCardColumns = New ObservableCollection(Of Object)
                ElseIf Not _dataCardColumns.All(Function(x) x Is Nothing OrElse TypeOf x Is ConfigurationBase) Then
                    _dataCardColumns = Zalnomex.Extension.iTools.Services.ConfigurationService.ToCommoniToolsConfigurations(_dataCardColumns)
                End If
                Return _dataCardColumns
            End Get
            Set(value As ObservableCollection(Of Object))
                If Object.Equals(DataCardColumns, value) Then
                    Return
                End If
                _dataCardColumns = value
                If _dataCardColumns IsNot Nothing Then
                    _dataCardColumns = Zalnomex.Extension.iTools.Services.ConfigurationService.ToCommoniToolsConfigurations(_dataCardColumns)
                End If
                OnPropertyChanged(NameOf(DataCardColumns))
            End Set
        End Property
#End Region

#Region "Constructors"
        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(name As String)
            MyBase.New(name)
        End Sub
#End Region

        ''' <summary>
        ''' The configuration controls that edit this tab.
        ''' </summary>
        Public Function ToCommoniToolsConfigurationControls() As IEnumerable(Of Object)
            Return Zalnomex.Extension.iTools.Services.ConfigurationService.ToCommoniToolsConfigurationControls(Me)
        End Function

    End Class
End Namespace
