' View model that holds a QuickProjectFolder configuration, given to the constructor or set later,
' and offers a command for choosing its template folder in Vault. The command opens a Vault folder
' browser and stores the chosen folder, fetched again from the document service, on the
' configuration.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports PropertyChanged

Namespace ViewModels
    Public Class QuickProjectFolderConfigurationControlViewModel
        Implements INotifyPropertyChanged

#Region "INotifyPropertyChanged Implementation"
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region

        Public Property Configuration As QuickProjectFolder
            Get
                Return _Configuration
            End Get
            Set
                ' Object.Equals also handles Nothing on either side, so assigning the same
                ' instance or Nothing twice does nothing.
                If Object.Equals(_Configuration, Value) Then Return
                _Configuration = Value
            End Set
        End Property
        Private _Configuration As QuickProjectFolder

#Region "Commands"
        Public Sub New(model As QuickProjectFolder)
            Configuration = model
        End Sub
        Public Sub New()
        End Sub

        Public Overloads ReadOnly Property BrowseForFolderTemplateCommand As RelayCommand
            Get
                ' The command is created once; later reads return the stored field as soon as it
                ' is not Nothing.
                Return If(_browseForFolderTemplateCommand, ProcessService.AssignCommand(Of RelayCommand)(_browseForFolderTemplateCommand, New RelayCommand(AddressOf BrowseForFolderTemplate)))
            End Get
        End Property
        Private _browseForFolderTemplateCommand As RelayCommand

        Private Sub BrowseForFolderTemplate()
            If Configuration Is Nothing Then Return
            ' A Nothing result is treated as no selection and leaves TemplateFolder unchanged.
            Dim selfolder As IEntity = VaultService.Instance.BrowseFolder()
            If selfolder IsNot Nothing Then
                ' The browsed entity's EntityIterationId serves as the folder id for fetching the
                ' full web-service Folder object.
                Configuration.TemplateFolder = VaultService.Instance.Connection.WebServiceManager.DocumentService.GetFolderById(selfolder.EntityIterationId)
            End If
        End Sub
#End Region
    End Class
End Namespace
