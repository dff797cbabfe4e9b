' Backs a key/value parameter entry control by offering a fixed list of keys and a list of values
' for binding. The view model listens to its own PropertyChanged event so that choosing a key
' clears the value list. The key list is filled once, in the constructor.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports PropertyChanged
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
    Public Class JobParameterAddControlViewModel
        Implements INotifyPropertyChanged

        Public Property MainControl As JobParameterAddControl

#Region "Property"
        Public Property Keys As ObservableCollection(Of String) = New ObservableCollection(Of String)
        Public Property SelectedKeyText As String

        Public Property Values As ObservableCollection(Of String) = New ObservableCollection(Of String)
        Public Property SelectedValueText As String
#End Region

#Region "Constructors"
        Public Sub New(mainControl As JobParameterAddControl)
            Me.MainControl = mainControl

            Keys.Add("JobProcessorKey")
            Keys.Add("JobGroupKey")

            ' Nothing in this class raises PropertyChanged itself, so this handler runs only when
            ' change notification is woven into the auto-properties, as the imported
            ' PropertyChanged library does.
            AddHandler PropertyChanged, AddressOf ControlsPropertyChanged

        End Sub
#End Region

#Region "Event handler"
        Public Sub ControlsPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            Dim mainPropertyName As String = e.PropertyName
            Select Case (mainPropertyName)
                Case "SelectedKeyText"
                    ' Only SelectedKeyText changes are acted on, and clearing happens first so
                    ' values from a previous key never remain; SelectedValueText is left
                    ' unchanged.
                    Me.Values.Clear()

                    Select Case SelectedKeyText
                        Case "JobProcessorKey"

                    End Select
            End Select
        End Sub
#End Region

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    End Class

End Namespace
