' Backs a configuration control for a single SynchronizationFile with one lazily created command
' that lets the user pick a Vault file. The chosen entity's iteration id is resolved through the
' connection's DocumentService into a web-service File object, which is stored on
' Configuration.File.
Imports System.ComponentModel
Imports Autodesk.Connectivity.WebServices
Imports PropertyChanged
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services

Namespace ViewModels
    Public Class SynchronizationFileConfigurationControlViewModel
        Implements INotifyPropertyChanged

#Region "Constructors"
        Public Sub New()

        End Sub

        Public Sub New(model As SynchronizationFile)
            Configuration = model
        End Sub
#End Region

#Region "Properties"
        Public Property Configuration As SynchronizationFile

        Private _browseFileCommand As RelayCommand

        Public ReadOnly Property BrowseFileCommand As RelayCommand
            Get
                ' The RelayCommand is built only while the backing field is Nothing.
                Return If(_browseFileCommand, ProcessService.AssignCommand(_browseFileCommand, New RelayCommand(AddressOf BrowseFile)))
            End Get
        End Property

        Private Sub BrowseFile()
            If Configuration IsNot Nothing Then
                Dim visibleFile = VaultService.Instance.BrowseFile
                If visibleFile IsNot Nothing Then
                    ' GetFileById is called with EntityIterationId, so the stored File corresponds
                    ' to the iteration picked in the browser.
                    Configuration.File = VaultService.Instance.Connection.WebServiceManager.DocumentService.GetFileById(visibleFile.EntityIterationId)
                End If
            End If

        End Sub

#End Region


#Region "PropertyChange Handling"

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
#End Region

    End Class
End Namespace
