' Backs a configuration control for a SynchronizationBase model by exposing RelayCommands that
' pick or clear its pre-, post- and shutdown scripts and choose its icon. Each command is created
' on first read of its property and then reused. Each browse command asks VaultService for an
' entity and, when one comes back, stores it on Configuration as a file iteration. Each remove
' command sets the matching script to Nothing. The remove and icon commands do nothing while
' Configuration is Nothing.
Imports System.ComponentModel
Imports Autodesk.Connectivity.WebServices
Imports PropertyChanged
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Utils
Imports VDF = Autodesk.DataManagement.Client.Framework

Namespace ViewModels
    Public Class SynchronizationBaseConfigurationControlViewModel
        Implements INotifyPropertyChanged


        Public Property Configuration As SynchronizationBase
        ''' <summary>
        ''' Defaults to the shared VaultService.Instance, but it is an ordinary settable property,
        ''' so another instance can be assigned. Every browse command in this class goes through it.
        ''' </summary>
        Public Property VaultService As VaultService = VaultService.Instance

#Region "Constructors"
        ''' <summary>
        ''' Leaves Configuration as Nothing until it is assigned through the property.
        ''' </summary>
        Public Sub New()

        End Sub

        Public Sub New(model As SynchronizationBase)
            Configuration = model
        End Sub
#End Region

#Region "Properties"

        Private _browseForPreScriptCommand As RelayCommand

        Public ReadOnly Property BrowseForPreScriptCommand As RelayCommand
            Get
                ' If returns the cached field when it is set. Only when the field is Nothing is
                ' ProcessService.AssignCommand evaluated with a fresh RelayCommand, and its result
                ' is what callers receive.
                Return If(_browseForPreScriptCommand, ProcessService.AssignCommand(_browseForPreScriptCommand, New RelayCommand(AddressOf BrowseForPreScript)))
            End Get
        End Property

        Private Sub BrowseForPreScript()
            Dim visibleFile As VDF.Vault.Currency.Entities.IEntity
            ' A Nothing result leaves the existing PreScript untouched. Otherwise the entity is
            ' converted with ToFileIteration before it is stored.
            visibleFile = VaultService.BrowseFile
            If visibleFile IsNot Nothing Then
                Configuration.PreScript = visibleFile.ToFileIteration
            End If
        End Sub


        Private _browseForPostScriptCommand As RelayCommand

        Public ReadOnly Property BrowseForPostScriptCommand As RelayCommand
            Get
                ' Same lazy creation as the pre-script command, bound to BrowseForPostScript.
                Return If(_browseForPostScriptCommand, ProcessService.AssignCommand(_browseForPostScriptCommand, New RelayCommand(AddressOf BrowseForPostScript)))
            End Get
        End Property

        Private Sub BrowseForPostScript()
            Dim visibleFile As VDF.Vault.Currency.Entities.IEntity
            visibleFile = VaultService.BrowseFile
            If visibleFile IsNot Nothing Then
                ' Same flow as BrowseForPreScript, but the converted iteration lands on
                ' PostScript.
                Configuration.PostScript = visibleFile.ToFileIteration
            End If
        End Sub


        Private _removePreScriptCommand As RelayCommand

        Public ReadOnly Property RemovePreScriptCommand As RelayCommand
            Get
                Return If(_removePreScriptCommand, ProcessService.AssignCommand(_removePreScriptCommand, New RelayCommand(AddressOf RemovePreScript)))
            End Get
        End Property

        Private Sub RemovePreScript()
            If Configuration IsNot Nothing Then
                ' Clearing only sets the reference on the model to Nothing.
                Configuration.PreScript = Nothing
            End If
        End Sub

        Private _removePostScriptCommand As RelayCommand

        Public ReadOnly Property RemovePostScriptCommand As RelayCommand
            Get
                Return If(_removePostScriptCommand, ProcessService.AssignCommand(_removePostScriptCommand, New RelayCommand(AddressOf RemovePostScript)))
            End Get
        End Property

        Private Sub RemovePostScript()
            If Configuration IsNot Nothing Then
                Configuration.PostScript = Nothing
            End If
        End Sub

        Private _browseForShutdownScriptCommand As RelayCommand

        Public ReadOnly Property BrowseForShutdownScriptCommand As RelayCommand
            Get
                ' Lazily created like the other commands and bound to BrowseForShutdownScript.
                Return If(_browseForShutdownScriptCommand, ProcessService.AssignCommand(_browseForShutdownScriptCommand, New RelayCommand(AddressOf BrowseForShutdownScript)))
            End Get
        End Property

        Private Sub BrowseForShutdownScript()
            Dim visibleFile As VDF.Vault.Currency.Entities.IEntity
            visibleFile = VaultService.BrowseFile
            If visibleFile IsNot Nothing Then
                ' A Nothing result from BrowseFile leaves ShutdownScript as it was.
                Configuration.ShutdownScript = visibleFile.ToFileIteration
            End If
        End Sub

        Private _removeShutdownScriptCommand As RelayCommand

        Public ReadOnly Property RemoveShutdownScriptCommand As RelayCommand
            Get
                Return If(_removeShutdownScriptCommand, ProcessService.AssignCommand(_removeShutdownScriptCommand, New RelayCommand(AddressOf RemoveShutdownScript)))
            End Get
        End Property

        Private Sub RemoveShutdownScript()
            If Configuration IsNot Nothing Then
                Configuration.ShutdownScript = Nothing
            End If
        End Sub

        Private _browseForSynchronizationIconCommand As RelayCommand

        Public ReadOnly Property BrowseForSynchronizationIconCommand As RelayCommand
            Get
                Return If(_browseForSynchronizationIconCommand, ProcessService.AssignCommand(_browseForSynchronizationIconCommand, New RelayCommand(AddressOf BrowseForSynchronizationIcon)))
            End Get
        End Property

        Private Sub BrowseForSynchronizationIcon()
            If Configuration IsNot Nothing Then
                ' The current icon is handed to ImageService.BrowseForIcon, and its return value
                ' always replaces Configuration.Icon, so that method decides what a cancelled
                ' browse yields.
                Configuration.Icon = ImageService.BrowseForIcon(Configuration.Icon)
            End If
        End Sub
#End Region

#Region "PropertyChange Handling"

        ''' <summary>
        ''' Declared to satisfy INotifyPropertyChanged. Nothing in this class raises it directly.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
#End Region

    End Class
End Namespace
