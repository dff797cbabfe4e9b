Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Extension.iTools.Models
Imports Zalnomex.Extension.iTools.Views.Controls

Namespace ViewModels
    ''' <summary>
    ''' Edits the data cards of a profile. The selected card's tabs go to the tab editor, the
    ''' selected tab's columns to the column editor and the selected column's fields to the field
    ''' editor.
    ''' </summary>
    Public Class DataCardConfigurationControlViewModel
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Nothing in this class raises the event; the editors below are kept in step by direct
        ''' assignment instead.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Properties"
        Public Property MainControl As DataCardConfigurationControl

        Private _dataCards As ObservableCollection(Of DataCard)
        Public Property DataCards As ObservableCollection(Of DataCard)
            Get
                Return _dataCards
            End Get
            Set(value As ObservableCollection(Of DataCard))
                ' Assigning a new list selects its first card, which refills every editor below;
                ' an empty list or Nothing selects no card.
                If Object.Equals(_dataCards, value) Then Return
                _dataCards = value
                SelectedDataCard = _dataCards?.FirstOrDefault()
            End Set
        End Property

        Private _selectedDataCard As DataCard
        Public Property SelectedDataCard As DataCard
            Get
                Return _selectedDataCard
            End Get
            Set(value As DataCard)
                If Object.Equals(_selectedDataCard, value) Then Return
                _selectedDataCard = value
                ' Each card selection cascades down: its tabs go to the tab editor, the first tab
                ' is selected, that tab's columns go to the column editor and the first column's
                ' fields go to the field editor. A card with tabs A and B shows A and the first
                ' column of A. A card without tabs sends empty collections down the chain.
                Dim tabEditor = MainControl.DataCardTabConfigurationControl.ViewModel
                ' With no card selected, the tab editor gets a new empty collection rather than
                ' Nothing.
                tabEditor.DataCardTabs = If(_selectedDataCard?.Tabs, New ObservableCollection(Of Object))
                ' Tabs holds Object items, so only DataCardTabBase entries can become the selected
                ' tab.
                tabEditor.SelectedDataCardTab = tabEditor.DataCardTabs.OfType(Of DataCardTabBase).FirstOrDefault()
                ' This is called directly, so the column editor follows the card whether or not
                ' the tab editor reports the new selection.
                ShowColumns(tabEditor.SelectedDataCardTab)
            End Set
        End Property
#End Region

#Region "Constructor"
        Public Sub New(mainControl As DataCardConfigurationControl)
            Me.MainControl = mainControl
            ' Both child view models must exist when this runs. From then on, their selection
            ' changes drive the column editor and the field editor.
            AddHandler Me.MainControl.DataCardTabConfigurationControl.ViewModel.PropertyChanged, AddressOf TabEditorPropertyChanged
            AddHandler Me.MainControl.DataCardColumnConfigurationControl.ViewModel.PropertyChanged, AddressOf ColumnEditorPropertyChanged
        End Sub
#End Region

#Region "Methods"
        Private Sub TabEditorPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            ' The property name is matched as a string, so renaming the tab editor's property
            ' breaks this link without a compile error.
            If e.PropertyName = "SelectedDataCardTab" Then
                ShowColumns(MainControl.DataCardTabConfigurationControl.ViewModel.SelectedDataCardTab)
            End If
        End Sub

        Private Sub ColumnEditorPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            If e.PropertyName = "SelectedDataCardColumn" Then
                ShowProperties(MainControl.DataCardColumnConfigurationControl.ViewModel.SelectedDataCardColumn)
            End If
        End Sub

        Private Sub ShowColumns(tab As DataCardTabBase)
            Dim columnEditor = MainControl.DataCardColumnConfigurationControl.ViewModel
            ' No tab, or a tab without columns, gives the column editor an empty collection. The
            ' first DataCardColumnBase entry then becomes the selected column.
            columnEditor.DataCardColumns = If(tab?.DataCardColumns, New ObservableCollection(Of Object))
            columnEditor.SelectedDataCardColumn = columnEditor.DataCardColumns.OfType(Of DataCardColumnBase).FirstOrDefault()
            ' This is called directly, as in the card setter, so the field editor follows even
            ' when the column editor sends no notification.
            ShowProperties(columnEditor.SelectedDataCardColumn)
        End Sub

        Private Sub ShowProperties(column As DataCardColumnBase)
            ' A missing column gives the field editor an empty collection.
            MainControl.DataCardPropertiesConfigurationControl.ViewModel.DataCardProperties = If(column?.DataCardProperties, New ObservableCollection(Of Object))
        End Sub
#End Region

#Region "Commands"
        Private _addDataCardCommand As RelayCommand
        Public ReadOnly Property AddDataCardCommand As RelayCommand
            Get
                ' Returns the cached command, or on the first read the value that AssignCommand
                ' gives for a new command.
                Return If(_addDataCardCommand, ProcessService.AssignCommand(_addDataCardCommand, New RelayCommand(AddressOf AddDataCard)))
            End Get
        End Property

        Private Sub AddDataCard()
            Dim result = DialogService.GetStringFromUser("Enter name", Nothing)
            ' Only OK adds a card. Its name is taken as entered, including blank or repeated
            ' names. DataCards must already be set.
            If result.Item1 = DialogResult.OK Then
                DataCards.Add(New DataCard(result.Item2))
                ' Selecting the new card shows its tabs, if it has any, in the editors below.
                SelectedDataCard = DataCards.Last()
            End If
        End Sub

        Private _removeDataCardCommand As RelayCommand
        Public ReadOnly Property RemoveDataCardCommand As RelayCommand
            Get
                Return If(_removeDataCardCommand, ProcessService.AssignCommand(_removeDataCardCommand, New RelayCommand(AddressOf RemoveDataCard)))
            End Get
        End Property

        Private Sub RemoveDataCard()
            If SelectedDataCard Is Nothing Then Return
            DataCards.Remove(SelectedDataCard)
            ' After removal the first remaining card is selected. Removing the last card selects
            ' Nothing and empties every editor below.
            SelectedDataCard = DataCards.FirstOrDefault()
        End Sub
#End Region

    End Class
End Namespace
