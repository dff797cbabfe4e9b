Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Models

Namespace Models
    ''' <summary>
    ''' The commands section of a profile: the explorer's own commands that are hidden.
    ''' </summary>
    Public Class CommandsConfiguration
        Inherits ConfigurationBase

        Private _vaultExplorerHiddenCommands As ObservableCollection(Of Object)
        ''' <summary>
        ''' VaultExplorerHiddenCommandBase items; the editor's list is ObservableCollection(Of Object).
        ''' </summary>
        Public Property VaultExplorerHiddenCommands As ObservableCollection(Of Object)
            Get
                _vaultExplorerHiddenCommands = ToConfigurations(_vaultExplorerHiddenCommands)
                Return _vaultExplorerHiddenCommands
            End Get
            Set(value As ObservableCollection(Of Object))
                _vaultExplorerHiddenCommands = value
            End Set
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

    End Class
End Namespace
