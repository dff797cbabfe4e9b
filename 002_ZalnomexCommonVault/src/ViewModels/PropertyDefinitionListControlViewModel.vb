' Holds an editable list of PropertyDefinition entries for a list control, each wrapping a Vault
' PropDef, plus the full sorted set of Vault definitions the entries can be chosen from. Commands
' add an entry that defaults to the first known Vault definition, remove the last entry, and copy
' or paste the whole list. Copy and paste go through the shared CopiedPropertyDefinitions
' property, so a list copied in one control instance can be pasted into another.
#Region " Imports "

Imports Autodesk.Connectivity.WebServices
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Views.Controls


#End Region

Namespace ViewModels
    Public Class PropertyDefinitionListControlViewModel
        Implements INotifyPropertyChanged

#Region " Constructor "

        Public Sub New(mainControl As PropertyDefinitionListControl)

            Me.MainControl = mainControl

        End Sub

#End Region

#Region " Fields "

        ''' <summary>
        ''' Shared by every instance. CopyList stores a reference to the source collection rather
        ''' than a snapshot, so later edits to that list show up in a later paste.
        ''' </summary>
        Public Shared Property CopiedPropertyDefinitions As ObservableCollection(Of PropertyDefinition)

#End Region

#Region " Properties "

        Public Property MainControl As PropertyDefinitionListControl

        ''' <summary>
        ''' Resolved once, when the view model is created.
        ''' </summary>
        Private ReadOnly Property VaultService As VaultService = VaultService.Instance

        Private Property _propertyDefinitions As ObservableCollection(Of PropertyDefinition)

        Public Property PropertyDefinitions As ObservableCollection(Of PropertyDefinition)
            Get
                If Me._propertyDefinitions Is Nothing Then
                    Me._propertyDefinitions = New ObservableCollection(Of PropertyDefinition)
                End If

                Return Me._propertyDefinitions
            End Get
            Set(value As ObservableCollection(Of PropertyDefinition))

                If Object.Equals(Me.PropertyDefinitions, value) Then
                    Exit Property
                End If


                Me._propertyDefinitions = value
                ' update the PropDef by its DispName, so that drop downs can refresh self ;-)

                If Me._propertyDefinitions IsNot Nothing Then
                    ' ReSharper disable once PossibleNullReferenceException

                    For Each propertyDefinition In Me._propertyDefinitions
                        ' Replaces each entry's PropDef with the instance from
                        ' AllPropertyDefinitions that has the same display name, so the object
                        ' matches one in AutodeskPropertyDefinitions. An entry whose name is not
                        ' found ends up with Nothing.
                        propertyDefinition.PropertyDefinition = Me.VaultService.AllPropertyDefinitions.FirstOrDefault(Function(x) x.DispName = propertyDefinition.PropertyDefinition?.DispName)
                    Next
                End If

            End Set
        End Property

        Private Property _autodeskPropertyDefinitions As ObservableCollection(Of PropDef)

        Public Property AutodeskPropertyDefinitions As ObservableCollection(Of PropDef)
            Get
                If Me._autodeskPropertyDefinitions Is Nothing Then
                    Me._autodeskPropertyDefinitions = New ObservableCollection(Of PropDef)

                    ' Unlike the configuration window, this list is not filtered, so inactive and
                    ' system definitions are offered too.
                    For Each item In (From x In Me.VaultService.AllPropertyDefinitions Order By x.DispName)
                        Me._autodeskPropertyDefinitions.Add(item)
                    Next

                End If

                Return Me._autodeskPropertyDefinitions
            End Get
            Set(value As ObservableCollection(Of PropDef))

                If Object.Equals(Me.AutodeskPropertyDefinitions, value) Then
                    Exit Property
                End If

                Me._autodeskPropertyDefinitions = value
            End Set
        End Property

        Private _addPropertyDefinitionCommand As RelayCommand

        Public ReadOnly Property AddPropertyDefinitionCommand As RelayCommand
            Get
                ' When the field is still Nothing, a command bound to AddPropertyDefinition is
                ' created and passed with the field to ProcessService.AssignCommand, and that
                ' call's result is returned. The same pattern builds the other three commands.
                Return If(Me._addPropertyDefinitionCommand, Zalnomex.Common.Services.ProcessService.AssignCommand(Me._addPropertyDefinitionCommand, New RelayCommand(AddressOf Me.AddPropertyDefinition)))
            End Get
        End Property

        ''' <summary>
        ''' Adds a default property definition.
        ''' </summary>
        Private Sub AddPropertyDefinition()

            If Not Me.PropertyDefinitions Is Nothing Then
                ' The default is the first entry of AllPropertyDefinitions in its own order, not
                ' the alphabetical first; First throws if that list is empty.
                Me.PropertyDefinitions.Add(New PropertyDefinition(Me.VaultService.AllPropertyDefinitions.First))
            End If

        End Sub

        Private _removePropertyDefinitionCommand As RelayCommand

        Public ReadOnly Property RemovePropertyDefinitionCommand As RelayCommand
            Get
                Return If(Me._removePropertyDefinitionCommand, Zalnomex.Common.Services.ProcessService.AssignCommand(Me._removePropertyDefinitionCommand, New RelayCommand(AddressOf Me.RemovePropertyDefinition)))
            End Get
        End Property

        ''' <summary>
        ''' Remove the last property definition.
        ''' </summary>
        Private Sub RemovePropertyDefinition()

            ' Does nothing on an empty list.
            If Me.PropertyDefinitions.Any Then
                Me.PropertyDefinitions.Remove(Me.PropertyDefinitions.Last)
            End If

        End Sub

        Private _copyListCommand As RelayCommand

        Public ReadOnly Property CopyListCommand As RelayCommand
            Get
                Return If(Me._copyListCommand, Zalnomex.Common.Services.ProcessService.AssignCommand(Me._copyListCommand, New RelayCommand(AddressOf Me.CopyList)))
            End Get
        End Property

        ''' <summary>
        ''' Copies the bound property definition list.
        ''' </summary>
        Private Sub CopyList()

            PropertyDefinitionListControlViewModel.CopiedPropertyDefinitions = Me.PropertyDefinitions

        End Sub

        Private _pasteListCommand As RelayCommand

        Public ReadOnly Property PasteListCommand As RelayCommand
            Get
                Return If(Me._pasteListCommand, Zalnomex.Common.Services.ProcessService.AssignCommand(Me._pasteListCommand, New RelayCommand(AddressOf Me.PasteList)))
            End Get
        End Property

        ''' <summary>
        ''' Pastes the bound property definition list.
        ''' </summary>
        Private Sub PasteList()

            If PropertyDefinitionListControlViewModel.CopiedPropertyDefinitions Is Nothing Then
                Exit Sub
            End If

            For Each item In PropertyDefinitionListControlViewModel.CopiedPropertyDefinitions.ToList
                ' A new wrapper is made for each copied PropDef, so pasted entries are independent
                ' of the source list. ToList takes a snapshot first, so pasting a list into itself
                ' does not change the collection while it is being enumerated; it doubles the
                ' entries instead.
                Me.PropertyDefinitions.Add(New PropertyDefinition(item.PropertyDefinition))
            Next

        End Sub

#End Region

#Region " Implements "

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region

    End Class
End Namespace
