' Supplies a configuration control with an Inventor Xt export configuration and a list of
' selectable version numbers. The version list is built lazily the first time it is read. Both
' setters compare with Object.Equals and return early when the value is equal.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports PropertyChanged

Namespace ViewModels
Public Class JobProcessorExportInventorXtConfigurationControlViewModel
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler _
        Implements INotifyPropertyChanged.PropertyChanged

    Private Property _versions As ObservableCollection(Of Double)
    Public Property Versions As ObservableCollection(Of Double)
        Get
            ' The list is built when the backing field is Nothing, so after Versions is set to
            ' Nothing the next read rebuilds the default list.
            If _versions Is Nothing Then
                _versions = New ObservableCollection(Of Double)
                ' The values run downward from 31 to 9, which gives 23 entries with the highest
                ' first.
                _versions.Add(31)
                _versions.Add(30)
                _versions.Add(29)
                _versions.Add(28)
                _versions.Add(27)
                _versions.Add(26)
                _versions.Add(25)
                _versions.Add(24)
                _versions.Add(23)
                _versions.Add(22)
                _versions.Add(21)
                _versions.Add(20)
                _versions.Add(19)
                _versions.Add(18)
                _versions.Add(17)
                _versions.Add(16)
                _versions.Add(15)
                _versions.Add(14)
                _versions.Add(13)
                _versions.Add(12)
                _versions.Add(11)
                _versions.Add(10)
                _versions.Add(9)
            End If
            Return _versions
        End Get
        Set(value As ObservableCollection(Of Double))
            ' This compares through the getter, so a Nothing field is filled with the default list
            ' before the comparison.
            If Object.Equals(Versions, value) Then Return

            _versions = value
        End Set
    End Property

    Private _Configuration As Models.JobProcessorExportInventorXt
    Public Property Configuration As Models.JobProcessorExportInventorXt
        Get
            Return _Configuration
        End Get
        Set(value As Models.JobProcessorExportInventorXt)
            If Object.Equals(_Configuration, value) Then Return

            _Configuration = value
        End Set
    End Property

    Public Sub New()
        Configuration = New Models.JobProcessorExportInventorXt
    End Sub
    ''' <summary>
    ''' If model is Nothing, Object.Equals(new instance, Nothing) is False, so Configuration ends up
    ''' Nothing rather than keeping the fresh instance.
    ''' </summary>
    Public Sub New(model As Models.JobProcessorExportInventorXt)
        Configuration = New Models.JobProcessorExportInventorXt
        Me.Configuration = model
    End Sub
End Class
End Namespace
