' Backs a configuration control that holds a list of hidden Vault Explorer commands and shows
' editor controls for the selected one. The add command opens a modal window, removes from its
' choices each command already listed (matched by display name), and appends the chosen one when
' the result is Ok. The remove command deletes the current selection. Changing the selection
' rebuilds VaultExplorerHiddenCommandControls from the configuration service, so the editor
' controls always follow the selected object.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Services

Namespace ViewModels
Public Class VaultExplorerHiddenCommandsConfigurationControlViewModel
    Implements INotifyPropertyChanged
    Public Property VaultExplorerHiddenCommandControls As New ObservableCollection(Of Object)
    Private Property _vaultExplorerHiddenCommands As ObservableCollection(Of Object)

    Public Property VaultExplorerHiddenCommands As ObservableCollection(Of Object)
        Get
            ' Creates the collection on first read, so bindings never get Nothing, even after the
            ' setter has been given Nothing.
            If _vaultExplorerHiddenCommands Is Nothing Then _vaultExplorerHiddenCommands = New ObservableCollection(Of Object)
            Return _vaultExplorerHiddenCommands
        End Get
        Set(value As ObservableCollection(Of Object))
            ' The comparison reads through the getter, so a Nothing field is first replaced by an
            ' empty collection before the check.
            If Equals(VaultExplorerHiddenCommands, value) Then Exit Property
            _vaultExplorerHiddenCommands = value
        End Set
    End Property

    Private Property _selectedVaultExplorerHiddenCommand As Common.Vault.Models.VaultExplorerHiddenCommandBase

    Public Property SelectedVaultExplorerHiddenCommand As Common.Vault.Models.VaultExplorerHiddenCommandBase
        Get
            Return _selectedVaultExplorerHiddenCommand
        End Get
        Set(value As Common.Vault.Models.VaultExplorerHiddenCommandBase)
            If Equals(SelectedVaultExplorerHiddenCommand, value) Then Exit Property
            _selectedVaultExplorerHiddenCommand = value
            ' Cleared before refilling so only the new selection's controls remain; selecting
            ' Nothing leaves the collection empty.
            VaultExplorerHiddenCommandControls.Clear()
            If _selectedVaultExplorerHiddenCommand IsNot Nothing Then
                For Each VaultExplorerHiddenCommandControl In iTools.Services.ConfigurationService.ToCommoniToolsConfigurationControls(_selectedVaultExplorerHiddenCommand)
                    VaultExplorerHiddenCommandControls.Add(VaultExplorerHiddenCommandControl)
                Next
            End If
        End Set
    End Property

    Private _addHiddenCommandCommand As Common.Utils.RelayCommand

    Public ReadOnly Property AddHiddenCommandCommand As Common.Utils.RelayCommand
        Get
            ' Once the field is set, If returns the cached command; otherwise
            ' ProcessService.AssignCommand receives the field and a new RelayCommand bound to
            ' AddHiddenCommand.
            Return If(_addHiddenCommandCommand, ProcessService.AssignCommand(_addHiddenCommandCommand, New Common.Utils.RelayCommand(AddressOf AddHiddenCommand)))
        End Get
    End Property

    Private Sub AddHiddenCommand()
        Dim VaultExplorerHiddenCommandAddWindow = New Common.Vault.Views.Windows.VaultExplorerHiddenCommandAddWindow
        ' Each item is cast to VaultExplorerHiddenCommandBase, so an item of any other type throws
        ' InvalidCastException.
        For Each VaultExplorerHiddenCommand As Common.Vault.Models.VaultExplorerHiddenCommandBase In VaultExplorerHiddenCommands
            VaultExplorerHiddenCommandAddWindow.ViewModel.HiddenCommands.Remove(VaultExplorerHiddenCommandAddWindow.ViewModel.HiddenCommands.FirstOrDefault(Function(x) x.DisplayName = VaultExplorerHiddenCommand.DisplayName))
        Next
        VaultExplorerHiddenCommandAddWindow.ShowDialog()

        ' Any other dialog result leaves the list unchanged.
        If VaultExplorerHiddenCommandAddWindow.ViewModel.DialogResult = Common.Enums.DialogResult.Ok Then
            VaultExplorerHiddenCommands.Add(VaultExplorerHiddenCommandAddWindow.ViewModel.SelectedHiddenCommand)
        End If
    End Sub

    Private _removeHiddenCommandCommand As Common.Utils.RelayCommand

    Public ReadOnly Property RemoveHiddenCommandCommand As Common.Utils.RelayCommand
        Get
            Return If(_removeHiddenCommandCommand, ProcessService.AssignCommand(_removeHiddenCommandCommand, New Common.Utils.RelayCommand(AddressOf RemoveHiddenCommand)))
        End Get
    End Property

    Private Sub RemoveHiddenCommand()
        ' With nothing selected, the command does nothing.
        If SelectedVaultExplorerHiddenCommand Is Nothing Then Exit Sub
        VaultExplorerHiddenCommands.Remove(SelectedVaultExplorerHiddenCommand)
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

End Class
End Namespace
