' A dialog view model for choosing one Vault Explorer command from a list of the explorer
' application's command ids. The list is built when HiddenCommands is first read. It is sorted by
' id, and an entry is skipped when one with the same display name already exists. The OK command
' sets DialogResult to Okay and closes the window. If the window closes any other way,
' DialogResult stays Unset, so a caller can check it and SelectedHiddenCommand once the window has
' closed.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services.VaultExplorer
Imports Zalnomex.Common.Vault.Views.Windows

Namespace ViewModels

    Public Class VaultExplorerHiddenCommandAddWindowViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
        Property DialogResult As DialogResult = DialogResult.Unset

        Public Sub New(mainWindow As VaultExplorerHiddenCommandAddWindow)
            Me.MainWindow = mainWindow
        End Sub

        Public Property MainWindow As VaultExplorerHiddenCommandAddWindow

        Public Property SelectedHiddenCommand As VaultExplorerHiddenCommandBase

        Private Property _hiddenCommands As ObservableCollection(Of VaultExplorerHiddenCommandBase)
        Public Property HiddenCommands As ObservableCollection(Of VaultExplorerHiddenCommandBase)
            Get
                If Me._hiddenCommands Is Nothing Then
                    Me._hiddenCommands = New ObservableCollection(Of VaultExplorerHiddenCommandBase)

                    ' OrderBy uses the default string comparer, so the ids appear in
                    ' culture-sensitive order.
                    For Each command As String In VaultService.Instance.ExplorerApplication.CommandIds.OrderBy(Function(x) x)
                        ' This linear duplicate check runs once per id while the list is filled,
                        ' so building the list grows quadratically with the number of commands.
                        If Not Me._hiddenCommands.Any(Function(x) x.DisplayName = command) Then
                            Me._hiddenCommands.Add(New VaultExplorerHiddenCommandBase(command))
                        End If
                    Next
                End If

                Return Me._hiddenCommands
            End Get
            Set(value As ObservableCollection(Of VaultExplorerHiddenCommandBase))
                ' The comparison reads the getter, so the list is built from the command ids
                ' before it is compared or replaced.
                If Object.Equals(Me.HiddenCommands, value) Then Return
                Me._hiddenCommands = value
            End Set
        End Property

        Private _okCommand As RelayCommand

        Public ReadOnly Property OkCommand() As RelayCommand
            Get
                ' On the first read, the field and a new RelayCommand bound to OkClick go through
                ' AssignCommand and its result is returned. Later reads return the field once it
                ' is set.
                Return If(Me._okCommand, Global.Zalnomex.Common.Services.ProcessService.AssignCommand(Me._okCommand, New RelayCommand(AddressOf Me.OkClick)))
            End Get
        End Property

        ''' <summary>
        ''' The command parameter is ignored. DialogResult is set before Close, so it already holds
        ''' Okay when the window finishes closing.
        ''' </summary>
        Private Sub OkClick(x As Object)
            Me.DialogResult = DialogResult.Okay
            Me.MainWindow.Close()
        End Sub

    End Class
End Namespace
