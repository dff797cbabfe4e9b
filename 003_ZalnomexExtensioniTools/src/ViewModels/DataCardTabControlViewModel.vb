Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports Zalnomex.Extension.iTools.Views.Controls

Namespace ViewModels
    ''' <summary>
    ''' The data cards shown side by side as tabs: the selected entity's own card first, then the
    ''' cards of its linked item or files.
    ''' </summary>
    Public Class DataCardTabControlViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property MainControl As DataCardTabControl

        Public Property Tabs As New ObservableCollection(Of DataCardTabControlTabItemViewModel)

        Public Property SelectedTab As DataCardTabControlTabItemViewModel

        Public Sub New(mainControl As DataCardTabControl)
            Me.MainControl = mainControl
            AddHandler Tabs.CollectionChanged, AddressOf TabsCollectionChanged
        End Sub

        ''' <summary>
        ''' A card added here shows its tab's entity, unless it was given one already (the Inventor
        ''' card finds its entity through its document).
        ''' </summary>
        Private Sub TabsCollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
            If e.NewItems Is Nothing Then Return
            For Each tab As DataCardTabControlTabItemViewModel In e.NewItems
                If tab.DataCard IsNot Nothing AndAlso tab.DataCard.SelectedEntity Is Nothing Then
                    tab.DataCard.SelectedEntity = tab.SelectedEntity
                End If
            Next
        End Sub

    End Class
End Namespace
