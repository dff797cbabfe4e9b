' Drives the new-folder dialog around its embedded folder control. The constructor initializes
' that control with the parent folder and listens to the control's view model. As a result, the OK
' button is enabled only while the entered name is not blank. OK marks the result as Ok, asks the
' control's view model to create or find the folder, and then closes the window. Cancel only marks
' the result as Cancel and closes the window.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports PropertyChanged
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Interfaces
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Views.Windows

Namespace ViewModels
Public Class NewFolderWindowViewModel
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' The PropertyChanged weaver attribute also raises change notifications for both commands
    ''' whenever MainWindow is assigned.
    ''' </summary>
    <AlsoNotifyFor("OkCommand", "CancelCommand")>
    Private Property MainWindow As NewFolderWindow

    ''' <summary>
    ''' Only OkClick sets Ok, so closing the window any other way leaves Cancel.
    ''' </summary>
    Public Property DialogResult As DialogResult = DialogResult.Cancel
    Public Property OkButtonEnabled As Boolean
    Public Sub New(mainWindow As NewFolderWindow, parentFolder As Folder)
        Me.MainWindow = mainWindow
        Me.MainWindow.NewFolderControl.Initialize(parentFolder)
        AddHandler Me.MainWindow.NewFolderControl.ViewModel.PropertyChanged, AddressOf Me.NewFolderControlViewModelPropertyChanged
    End Sub

    Public Sub NewFolderControlViewModelPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        ' Relies on the control's view model raising PropertyChanged for NewFolderName, since the
        ' name is never read anywhere else here.
        If e.PropertyName = "NewFolderName" Then Me.OkButtonEnabled = Not String.IsNullOrWhiteSpace(Me.MainWindow.NewFolderControl.ViewModel.NewFolderName)
    End Sub

    ReadOnly Property OkCommand As RelayCommand
        Get
            ' The command is created on first read, and once the field holds a command, that
            ' instance is returned again.
            Return If(Me._okCommand, ProcessService.AssignCommand(Of RelayCommand)(Me._okCommand, New RelayCommand(AddressOf Me.OkClick)))
        End Get
    End Property
    Private _okCommand As RelayCommand
    Private Sub OkClick(x As Object)
        Me.DialogResult = DialogResult.Ok
        ' Creation runs before Close, so NewFolder is already set by the time the window closes.
        Me.MainWindow.NewFolderControl.ViewModel.CreateNewFolder
        Me.MainWindow.Close()
    End Sub

    ReadOnly Property CancelCommand As RelayCommand
        Get
            Return If(Me._cancelCommand, ProcessService.AssignCommand(Of RelayCommand)(Me._cancelCommand, New RelayCommand(AddressOf Me.CancelClick)))
        End Get
    End Property

    Private _cancelCommand As RelayCommand
    Private Sub CancelClick(x As Object)
        Me.DialogResult = DialogResult.Cancel
        Me.MainWindow.Close()
    End Sub

End Class
End Namespace
