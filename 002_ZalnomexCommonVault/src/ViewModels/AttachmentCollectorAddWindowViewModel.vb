' Backs a dialog for choosing a new attachment collector. The list is filled lazily from the
' configuration service's new-collector list on first read, and the user's choice is held in
' SelectedAttachmentCollector. The OK command records DialogResult.OK and then closes the window,
' so callers read DialogResult once the window has closed.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Views.Windows
Imports Zalnomex.Common.Utils


Namespace ViewModels
Public Class AttachmentCollectorAddWindowViewModel
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Stays Cancel unless OkClick runs, so closing the window any other way reports a cancel.
    ''' </summary>
    Public Property DialogResult As DialogResult = DialogResult.Cancel

    Public Property MainWindow As AttachmentCollectorAddWindow


    Private WithEvents _attachmentCollectors As ObservableCollection(Of AttachmentCollectorBase)

    Public Property AttachmentCollectors As ObservableCollection(Of AttachmentCollectorBase)
        Get

            ' Filled only on the first read; later reads return the same collection.
            If _attachmentCollectors Is Nothing Then

                _attachmentCollectors = New ObservableCollection(Of AttachmentCollectorBase)

                Services.ConfigurationService.GetNewAttachmentCollectorsList().ForEach(Sub(x) _attachmentCollectors.Add(x))

            End If


            Return _attachmentCollectors
        End Get
        Set(ByVal value As ObservableCollection(Of AttachmentCollectorBase))
            ' Reading through the property runs the lazy fill first, so the comparison is made
            ' against the built list, never an unset field.
            If Object.Equals(Me.AttachmentCollectors, value) Then Return
            _attachmentCollectors = value
        End Set
    End Property


    Public Property SelectedAttachmentCollector As AttachmentCollectorBase


    Sub New(mainWindow As AttachmentCollectorAddWindow)

        Me.MainWindow = mainWindow

    End Sub

    Private _okCommand As RelayCommand
    Public ReadOnly Property OkCommand As RelayCommand
        Get
            Return ProcessService.AssignCommand(_okCommand, New RelayCommand(AddressOf OkClick))
        End Get
    End Property

    Private Sub OkClick(x As Object)


        ' Set before Close so code reacting to the window closing already sees OK.
        DialogResult = DialogResult.OK

        MainWindow.Close()

    End Sub

End Class
End Namespace
