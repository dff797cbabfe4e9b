' Exposes a SynchronizationFolder to data binding and lets the user pick its folder. Replacing
' Configuration raises change notifications for both the configuration and the browse command.
' Running the command asks VaultService for a folder and stores the matching folder from the
' document service in Configuration.Folder. Configuration must be set, through the model
' constructor or the property, before the command has any effect.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports Autodesk.Connectivity.Explorer.Extensibility
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services

Namespace ViewModels
  Public Class SynchronizationFolderConfigurationControlViewModel : Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Private Sub OnPropertyChanged(<CallerMemberName> Optional ByVal propertyName As String = Nothing)
      RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub


    Private _Configuration As SynchronizationFolder

    Public Property Configuration As SynchronizationFolder
      Get
        Return _Configuration
      End Get
      Set(value As SynchronizationFolder)
        ' Assigning a value equal to the current one returns early, so no change events are
        ' raised.
        If Equals(_Configuration, value) Then
          Return
        End If

        _Configuration = value
        ' Also announces BrowseFolderCommand so bindings re-read the command after the
        ' configuration is swapped.
        OnPropertyChanged("BrowseFolderCommand")
        OnPropertyChanged()
      End Set
    End Property

    Public Sub New()
    End Sub


    Public Sub New(model As SynchronizationFolder)
      Me.Configuration = model

    End Sub

#Region "Commands"
    Private _browseFolderCommand As RelayCommand
    Public ReadOnly Property BrowseFolderCommand() As RelayCommand
      Get
        ' The command is built only while the backing field is still Nothing; later reads return
        ' the stored instance.
        Return If(_browseFolderCommand, ProcessService.AssignCommand(_browseFolderCommand, New RelayCommand(Sub(param) BrowseFolder())))
      End Get
    End Property
    Private Sub BrowseFolder()
      ' Without a configuration the command does nothing.
      If Configuration IsNot Nothing Then

        Dim folder = VaultService.Instance.BrowseFolder
        If folder IsNot Nothing Then
          ' The folder id from the browse result is looked up again through the document service;
          ' a Nothing browse result leaves Folder unchanged.
          Configuration.Folder = VaultService.Instance.Connection.WebServiceManager.DocumentService.GetFolderById(folder.EntityIterationId)
        End If

      End If
    End Sub
#End Region
  End Class
End Namespace
