' Drives a configuration control for one attachment collector. Each command edits the bound
' Configuration in place: it picks a folder for the copy target, picks an icon from a file or from
' a file extension, opens a naming-scheme editor on its scheme list, or clears its single naming
' scheme. Every command does nothing when Configuration is Nothing. The parameterless constructor
' registers itself as the shared Instance, but the model constructor does not.
Imports System.ComponentModel
Imports Zalnomex.Common
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Windows
Imports Zalnomex.Common.Utils


Namespace ViewModels
Public Class AttachmentCollectorBaseConfigurationControlViewModel
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Set only by the parameterless constructor and never cleared, so it refers to the most
    ''' recently built instance of that kind.
    ''' </summary>
    Private Shared _instance As AttachmentCollectorBaseConfigurationControlViewModel

    Public Shared ReadOnly Property Instance As AttachmentCollectorBaseConfigurationControlViewModel
        Get
            Return _instance
        End Get
    End Property

    Public Property Configuration As AttachmentCollectorBase

    Public Property NamingSchemeVisible As Boolean = True

    Public Property ZipVisible As Boolean = True
    Public Sub New()
        _instance = Me
    End Sub

    Sub New(model As AttachmentCollectorBase)
        Me.Configuration = model
    End Sub

    Private _browseForCopyToTagetPathCommand As RelayCommand
    Public ReadOnly Property BrowseForCopyToTagetPathCommand As RelayCommand
        Get
            Return ProcessService.AssignCommand(_browseForCopyToTagetPathCommand, New RelayCommand(AddressOf BrowseForCopyToTagetPath))
        End Get
    End Property

    Private Sub BrowseForCopyToTagetPath()

        If Configuration IsNot Nothing Then

            ' The folder result is assigned unconditionally, unlike the extension icon browse,
            ' which keeps the old icon when nothing comes back.
            Configuration.CopyToTargetPath = FileService.BrowseFolder("MoveFiles")

        End If


    End Sub

    Private _browseForAttachmentCollectorIconCommand As RelayCommand
    Public ReadOnly Property BrowseForAttachmentCollectorIconCommand As RelayCommand
        Get
            Return ProcessService.AssignCommand(_browseForAttachmentCollectorIconCommand, New RelayCommand(AddressOf BrowseForAttachmentCollectorIcon))
        End Get
    End Property

    Private Sub BrowseForAttachmentCollectorIcon()
        If Configuration IsNot Nothing Then

            ' The current icon goes to the browser, and its return value replaces the stored one.
            Configuration.Icon = ImageService.BrowseForIcon(Configuration.Icon)

        End If
    End Sub

    Private _browseForAttachmentCollectorIconExtensionCommand As RelayCommand
    Public ReadOnly Property BrowseForAttachmentCollectorIconExtensionCommand As RelayCommand
        Get
            Return ProcessService.AssignCommand(_browseForAttachmentCollectorIconExtensionCommand, New RelayCommand(AddressOf BrowseForAttachmentCollectorIconExtension))
        End Get
    End Property

    Private Sub BrowseForAttachmentCollectorIconExtension()

        If Configuration IsNot Nothing Then

            Dim vIcon As System.Drawing.Icon = DialogService.GetIconByExtension()

            ' Only a returned icon is converted to bitmap bytes and stored; a Nothing result
            ' leaves the existing icon untouched.
            If vIcon IsNot Nothing Then Configuration.Icon = vIcon.ToBitmapByteArray

        End If

    End Sub

    Private _editAttachmentNamingSchemesCommand As RelayCommand
    Public ReadOnly Property EditAttachmentNamingSchemesCommand As RelayCommand
        Get
            Return ProcessService.AssignCommand(_editAttachmentNamingSchemesCommand, New RelayCommand(AddressOf EditNamingSchemes))
        End Get
    End Property

    Private Sub EditNamingSchemes()

        If Configuration IsNot Nothing Then

            Dim namingSchemeWindow As New NamingSchemeConfigurationWindow()

            ' The window's view model is handed the collector's own NamingSchemes object. No copy
            ' is made here, and nothing is written back after ShowDialog returns.
            namingSchemeWindow.NamingSchemeConfigurationControl.ViewModel.NamingSchemes = Configuration.NamingSchemes

            namingSchemeWindow.ShowDialog()

        End If


    End Sub

    Private _removeAttachmentNamingSchemeCommand As RelayCommand
    Public ReadOnly Property RemoveAttachmentNamingSchemeCommand As RelayCommand
        Get
            Return ProcessService.AssignCommand(_removeAttachmentNamingSchemeCommand, New RelayCommand(AddressOf RemoveNamingScheme))
        End Get
    End Property

    Private Sub RemoveNamingScheme()

        If Configuration IsNot Nothing Then

            ' Clears only the single NamingScheme property; the NamingSchemes list edited through
            ' the naming-scheme window is left as is.
            Configuration.NamingScheme = Nothing

        End If
    End Sub

End Class
End Namespace
