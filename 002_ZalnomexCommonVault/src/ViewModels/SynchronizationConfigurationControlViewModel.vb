' Keeps the list of synchronizations edited by a configuration control, plus the controls shown
' for the one currently selected. Setting SelectedSynchronization rebuilds SynchronizationControls
' from ConfigurationService. The add command opens a dialog, appends its result and selects it.
' The remove command deletes every item in SelectedSynchronizations, which this class never sets
' itself. Both commands are built on first read of their properties.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Extensions
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Views.Controls
Imports Zalnomex.Common.Vault.Views.Windows
Imports PropertyChanged

Namespace ViewModels
<AddINotifyPropertyChangedInterface>
Public Class SynchronizationConfigurationControlViewModel

#Region "Properties"
    Public Property VaultService As VaultService = VaultService.Instance

    Public Property Synchronizations As New ObservableCollection(Of Object)

    Public Property SynchronizationControls As New ObservableCollection(Of Object)

    Public Property SelectedSynchronizations As IEnumerable(Of Models.SynchronizationBase) = Enumerable.Empty(Of Models.SynchronizationBase)

    Private Property _selectedSynchronization As SynchronizationBase

    Public Property SelectedSynchronization As SynchronizationBase
        Get
            Return _selectedSynchronization
        End Get
        Set
            ' Assigning a value equal to the current one returns early, so the controls are not
            ' rebuilt for no change.
            If Equals(_selectedSynchronization, value) Then Return
            _selectedSynchronization = value

            ' The old controls are cleared first, so none of them outlive a selection change, and
            ' setting Nothing leaves the list empty.
            SynchronizationControls.Clear()
            If _selectedSynchronization IsNot Nothing Then
                For Each contr In Services.ConfigurationService.ToCommonConfigurationControls(_selectedSynchronization)
                    SynchronizationControls.Add(contr)
                Next
            End If
        End Set
    End Property
#End Region

    Public Sub New(mainControl As SynchronizationConfigurationControl)
    End Sub

#Region "Commands"
    Private _addSynchronizationCommand As RelayCommand

    Public ReadOnly Property AddSynchronizationCommand As RelayCommand
        Get
            ' While the field is Nothing, a new RelayCommand goes through
            ' ProcessService.AssignCommand and that result is returned; once the field holds a
            ' command, it is returned directly.
            Return If(_addSynchronizationCommand, ProcessService.AssignCommand(_addSynchronizationCommand, New RelayCommand(AddressOf AddSynchronization)))
        End Get
    End Property

    Private Sub AddSynchronization()
        Dim wnd As New SynchronizationAddWindow()
        wnd.ShowDialog()

        ' Any dialog result other than OK returns here and adds nothing.
        If wnd.ViewModel.DialogResult <> Common.Enums.DialogResult.OK Then Return

        Dim newSynchronization As Models.SynchronizationBase = wnd.ViewModel.SelectedSynchronization

        Synchronizations.Add(newSynchronization)
        ' The new item is last in the list, so selecting LastOrDefault routes it through the
        ' setter and shows its controls.
        SelectedSynchronization = Synchronizations.LastOrDefault
    End Sub

    Private _removeSynchronizationCommand As RelayCommand

    Public ReadOnly Property RemoveSynchronizationCommand As RelayCommand
        Get
            Return If(_removeSynchronizationCommand, ProcessService.AssignCommand(_removeSynchronizationCommand, New RelayCommand(AddressOf RemoveSynchronization)))
        End Get
    End Property

    Private Sub RemoveSynchronization()
        ' A current selection is required, but the removal acts on SelectedSynchronizations;
        ' SelectedSynchronization itself is not cleared here.
        If SelectedSynchronization Is Nothing Then Return

        ' ToList takes a copy first, so removing from Synchronizations cannot disturb a sequence
        ' that is enumerating it.
        SelectedSynchronizations.ToList.ForEach(
            Sub(x)
                Synchronizations.Remove(x)
            End Sub)
    End Sub
#End Region

End Class
End Namespace
