' Window view model for the item attachment manager: it keeps the window, disposes the hosted
' Vault browser when the window starts closing, and exposes a lazily created close command for
' that window.
Imports System.ComponentModel
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Views.Windows

Namespace ViewModels
Public Class ManageAttachmentsItemWindowViewModel
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Only used for attachment manager item windows.
    ''' </summary>
    ''' <param name="window">Main window.</param>
    Public Sub New(window As ManageAttachmentsItemWindow)
        Me.MainWindow = window

        ' Disposal runs on Closing; reading VaultBrowser here creates the browser if it was never
        ' read, then disposes it.
        AddHandler Me.MainWindow.Closing, Sub()
                                              Me.MainWindow.ManageAttachmentsItemControl.ViewModel.VaultBrowser.Dispose()
                                          End Sub
    End Sub

    ''' <summary>
    ''' Main window
    ''' </summary>
    Public Property MainWindow As ManageAttachmentsItemWindow

    Private _closeCommand As RelayCommand
    Public ReadOnly Property CloseCommand As RelayCommand
        Get
            ' Returns the cached command, or passes a new one with the field to
            ' ProcessService.AssignCommand and returns that result.
            Return If(_closeCommand, ProcessService.AssignCommand(_closeCommand, New RelayCommand(Sub(parameter) Close())))
        End Get
    End Property

    Public Sub Close()
        ' Close mainwindow
        Me.MainWindow.Close()
    End Sub
End Class
End Namespace
