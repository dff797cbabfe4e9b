' Holds a QuickProjectBase model for a view and lets the user replace its icon through a command.
' The PropertyChanged attribute supplies change notification, and the Configuration setter ignores
' equal values.
Imports System.ComponentModel
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Utils
Imports PropertyChanged

Namespace ViewModels
<AddINotifyPropertyChangedInterface>
Public Class QuickProjectBaseConfigurationControlViewModel
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private _Configuration As QuickProjectBase

    Public Property Configuration As QuickProjectBase
        Get
            Return _Configuration
        End Get
        Set(value As QuickProjectBase)
            ' Shared Equals treats two Nothing values as equal and otherwise uses the model's own
            ' equality, so an equal instance is not stored.
            If Equals(_Configuration, value) Then Return
            _Configuration = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal model As QuickProjectBase)
        Configuration = model
    End Sub

    Private _browseForEntityIconCommand As RelayCommand
    Public ReadOnly Property BrowseForEntityIconCommand() As RelayCommand
        Get
            ' A new RelayCommand is built on every read, and AssignCommand decides which instance
            ' is returned.
            Return ProcessService.AssignCommand(_browseForEntityIconCommand, New RelayCommand(AddressOf BrowseForEntityIcon))
        End Get
    End Property

    Private Sub BrowseForEntityIcon()
        ' Without a configuration, no icon browsing happens.
        If (Configuration IsNot Nothing) Then
            ' The current icon goes in, and whatever comes back always replaces it.
            Configuration.Icon = ImageService.BrowseForIcon(Configuration.Icon)
        End If
    End Sub

End Class
End Namespace
