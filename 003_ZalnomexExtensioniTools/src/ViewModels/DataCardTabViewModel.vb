Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Extension.iTools.Models

Namespace ViewModels
    ''' <summary>
    ''' One tab of a shown data card: one DataCardPropertiesViewModel per column of the tab.
    ''' </summary>
    Public Class DataCardTabViewModel
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Declared to satisfy INotifyPropertyChanged, but nothing in this class raises it.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property Configuration As DataCardTabBase

        Public ReadOnly Property DisplayName As String
            Get
                ' Follows whatever Configuration currently holds, and gives Nothing while
                ' Configuration is Nothing.
                Return Configuration?.DisplayName
            End Get
        End Property

        ''' <summary>
        ''' Starts empty, and the constructor adds nothing, so whoever builds the tab fills in its
        ''' columns.
        ''' </summary>
        Public Property Items As New ObservableCollection(Of DataCardPropertiesViewModel)

        ''' <summary>
        ''' Only stores the configuration, which may be Nothing, because DisplayName handles that
        ''' case.
        ''' </summary>
        Public Sub New(configuration As DataCardTabBase)
            Me.Configuration = configuration
        End Sub

    End Class
End Namespace
