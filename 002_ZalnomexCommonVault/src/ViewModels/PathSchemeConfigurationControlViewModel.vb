' Backs a control for editing a list of path schemes and the ordered items inside the selected
' scheme. Choosing an item rebuilds PathSchemeItemControls from ConfigurationService, so the
' editors shown always match the current item. The add commands open modal windows and read their
' view model after ShowDialog returns, and they add the result only on OK. Copy and paste go
' through a Shared collection, so a list copied in one instance can be pasted into another.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports PropertyChanged
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Views.Windows

Namespace ViewModels
    <AddINotifyPropertyChangedInterface>
    Public Class PathSchemeConfigurationControlViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' This is shared across all instances of this view model. It holds whatever collection
        ''' CopyList last assigned.
        ''' </summary>
        Public Shared Property CopiedPathSchemes As ObservableCollection(Of PathSchemeBase) = New ObservableCollection(Of PathSchemeBase)

        Private Property _selectedPathScheme As PathSchemeBase

        Public Property SelectedPathScheme As PathSchemeBase
            Get
                Return _selectedPathScheme
            End Get
            Set(value As PathSchemeBase)
                _selectedPathScheme = value
            End Set
        End Property

        Private Property _pathSchemes As ObservableCollection(Of PathSchemeBase)

        Public Property PathSchemes As ObservableCollection(Of PathSchemeBase)
            Get
                ' The getter never returns Nothing: a missing collection, including one set to
                ' Nothing, is replaced by a new empty one on the next read.
                If _pathSchemes Is Nothing Then
                    _pathSchemes = New ObservableCollection(Of PathSchemeBase)
                End If
                Return _pathSchemes
            End Get
            Set(value As ObservableCollection(Of PathSchemeBase))
                _pathSchemes = value
                If _pathSchemes IsNot Nothing Then
                    ' Assigning a list selects its first scheme, or Nothing when the list is
                    ' empty.
                    SelectedPathScheme = _pathSchemes.FirstOrDefault
                End If
            End Set
        End Property

        Public Property PathSchemeItemControls As ObservableCollection(Of Object) = New ObservableCollection(Of Object)

        Private Property _selectedPathSchemeItem As PathSchemeItemBase

        Public Property SelectedPathSchemeItem As PathSchemeItemBase
            Get
                Return _selectedPathSchemeItem
            End Get
            Set(value As PathSchemeItemBase)
                _selectedPathSchemeItem = value
                ' The control list is cleared on every assignment, so selecting Nothing leaves no
                ' editors shown.
                PathSchemeItemControls.Clear()
                If _selectedPathSchemeItem IsNot Nothing Then
                    ' One entry is added for each control that ConfigurationService returns for
                    ' the item, in the order returned.
                    For Each item In Services.ConfigurationService.ToCommonConfigurationControls(_selectedPathSchemeItem)
                        PathSchemeItemControls.Add(item)
                    Next
                End If
            End Set
        End Property

#Region "DelegateCommand AddPathSchemeItemCommand"

        Public ReadOnly Property AddPathSchemeItemCommand() As RelayCommand
            Get
                ' As with the other commands, the If operator returns the stored command when it
                ' is set, and only otherwise builds one through ProcessService.AssignCommand.
                Return If(m_AddPathSchemeItemCommand, ProcessService.AssignCommand(m_AddPathSchemeItemCommand, New RelayCommand(AddressOf AddPathSchemeItem)))
            End Get
        End Property

        Private m_AddPathSchemeItemCommand As RelayCommand
        Private Sub AddPathSchemeItem()
            ' Without a selected scheme there is nowhere to put the item, so the window is not
            ' opened.
            If SelectedPathScheme Is Nothing Then
                Return
            End If
            Dim addPathSchemeWindow As New PathSchemeItemAddWindow
            ' ShowDialog blocks until the window closes, so the view model is read only after the
            ' user's choice is final.
            addPathSchemeWindow.ShowDialog()
            If addPathSchemeWindow.ViewModel.DialogResult = DialogResult.OK Then
                ' The new item is appended after the scheme's existing items.
                SelectedPathScheme.SchemeItems.Add(addPathSchemeWindow.ViewModel.SelectedPathSchemeItem)
            End If
        End Sub


#End Region

#Region "DelegateCommand RemovePathSchemeItemCommand"

        Public ReadOnly Property RemovePathSchemeItemCommand() As RelayCommand
            Get
                Return If(m_RemovePathSchemeItemCommand, ProcessService.AssignCommand(m_RemovePathSchemeItemCommand, New RelayCommand(AddressOf RemovePathSchemeItem)))
            End Get
        End Property

        Private m_RemovePathSchemeItemCommand As RelayCommand
        Private Sub RemovePathSchemeItem()
            If SelectedPathScheme Is Nothing Then
                Return
            End If
            ' Removes SelectedPathSchemeItem from the scheme. The Any check
            ' returns early on an empty scheme.
            If SelectedPathScheme.SchemeItems.Any() = False Then
                Return
            End If
            ' When SelectedPathSchemeItem is Nothing or is not in this scheme, Remove returns
            ' False and the list stays unchanged.
            SelectedPathScheme.SchemeItems.Remove(SelectedPathSchemeItem)
        End Sub


#End Region

#Region "DelegateCommand AddPathSchemeCommand"

        Public ReadOnly Property AddPathSchemeCommand() As RelayCommand
            Get
                Return If(m_AddPathSchemeCommand, ProcessService.AssignCommand(m_AddPathSchemeCommand, New RelayCommand(AddressOf AddPathScheme)))
            End Get
        End Property

        Private m_AddPathSchemeCommand As RelayCommand
        Private Sub AddPathScheme()
            Dim addPathSchemeWindow As New PathSchemeAddWindow
            addPathSchemeWindow.ShowDialog()
            If addPathSchemeWindow.ViewModel.DialogResult = DialogResult.OK Then
                PathSchemes.Add(addPathSchemeWindow.ViewModel.SelectedPathSchemeNameTemplate)
                ' After Add the new scheme is the last entry, so selecting Last selects it.
                SelectedPathScheme = PathSchemes.Last
            End If
        End Sub


#End Region

#Region "DelegateCommand RemovePathSchemeCommand"

        Public ReadOnly Property RemovePathSchemeCommand() As RelayCommand
            Get
                Return If(m_RemovePathSchemeCommand, ProcessService.AssignCommand(m_RemovePathSchemeCommand, New RelayCommand(AddressOf RemovePathScheme)))
            End Get
        End Property

        Private m_RemovePathSchemeCommand As RelayCommand
        Private Sub RemovePathScheme()
            If SelectedPathScheme Is Nothing Then
                Return
            End If
            PathSchemes.Remove(SelectedPathScheme)
        End Sub


#End Region

#Region "DelegateCommand MovePathSchemeItemUpCommand"

        Public ReadOnly Property MovePathSchemeItemUpCommand() As RelayCommand
            Get
                Return If(m_MovePathSchemeItemUpCommand, ProcessService.AssignCommand(m_MovePathSchemeItemUpCommand, New RelayCommand(AddressOf MovePathSchemeItemUp)))
            End Get
        End Property

        Private m_MovePathSchemeItemUpCommand As RelayCommand
        Private Sub MovePathSchemeItemUp()
            If SelectedPathSchemeItem Is Nothing Then
                Return
            End If
            CollectionService.MoveUp(SelectedPathSchemeItem, SelectedPathScheme.SchemeItems)
        End Sub


#End Region

#Region "DelegateCommand MovePathSchemeItemDownCommand"

        Public ReadOnly Property MovePathSchemeItemDownCommand() As RelayCommand
            Get
                Return If(m_MovePathSchemeItemDownCommand, ProcessService.AssignCommand(m_MovePathSchemeItemDownCommand, New RelayCommand(AddressOf MovePathSchemeItemDown)))
            End Get
        End Property

        Private m_MovePathSchemeItemDownCommand As RelayCommand
        Private Sub MovePathSchemeItemDown()
            If SelectedPathSchemeItem Is Nothing Then
                Return
            End If
            CollectionService.MoveDown(SelectedPathSchemeItem, SelectedPathScheme.SchemeItems)
        End Sub


#End Region

#Region "DelegateCommand CopyListCommand"

        Public ReadOnly Property CopyListCommand() As RelayCommand
            Get
                Return If(m_CopyListCommand, ProcessService.AssignCommand(m_CopyListCommand, New RelayCommand(AddressOf CopyList)))
            End Get
        End Property

        Private m_CopyListCommand As RelayCommand
        Private Sub CopyList()
            ' This stores a reference to the same collection, not a copy. Schemes added to or
            ' removed from this list before pasting therefore also change what a later paste adds.
            CopiedPathSchemes = PathSchemes
        End Sub


#End Region

#Region "DelegateCommand PasteListCommand"

        Public ReadOnly Property PasteListCommand() As RelayCommand
            Get
                Return If(m_PasteListCommand, ProcessService.AssignCommand(m_PasteListCommand, New RelayCommand(AddressOf PasteList)))
            End Get
        End Property

        Private m_PasteListCommand As RelayCommand
        Private Sub PasteList()
            Dim app = VaultService.Instance
            ' ToList takes a snapshot first, so pasting into the same collection that was copied
            ' does not change the list being enumerated. Each item is added as its Clone result
            ' rather than as the original instance.
            For Each item In CopiedPathSchemes.ToList()
                PathSchemes.Add(item.Clone)
            Next
        End Sub

#End Region


    End Class
End Namespace
