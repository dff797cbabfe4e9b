Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Extension.iTools.Models
Imports Zalnomex.Extension.iTools.Views.Controls

Namespace ViewModels
    ''' <summary>
    ''' Offers the configurations that earlier versions of iTools stored in the vault, one entry
    ''' per version ("iTools.Configurations.2022", "….2021", …).
    ''' </summary>
    Public Class iToolsConfigurationImportControlViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' The earliest release the vault service knows (VaultService.ProductVersion).
        ''' </summary>
        Private Const FirstVersion As Integer = 2019

        Public Property MainControl As iToolsConfigurationImportControl

        Public Property Configurations As New ObservableCollection(Of iToolsImportConfiguration)

        Public Property SelectedConfiguration As iToolsImportConfiguration

        ''' <summary>
        ''' Newest version first; versions without a stored configuration are left out.
        ''' </summary>
        Public Sub New(mainControl As iToolsConfigurationImportControl)
            Me.MainControl = mainControl
            Try
                For version = CInt(Zalnomex.Common.Vault.Services.ConfigurationService.Version) - 1 To FirstVersion Step -1
                    Dim key = Zalnomex.Extension.iTools.Services.ConfigurationService.iToolsConfigurationVaultStorageBaseKey & version
                    Dim stored = Zalnomex.Common.Vault.Services.ConfigurationService.GetVaultData(Of ObservableCollection(Of iToolsConfiguration))(key)
                    If stored Is Nothing OrElse Not stored.Any() Then Continue For
                    Configurations.Add(New iToolsImportConfiguration(version.ToString()) With {.Configurations = stored})
                Next
                SelectedConfiguration = Configurations.FirstOrDefault()
            Catch ex As Exception
                ProcessService.ShowErrorMessagebox(ex.Message.ToErrorDescription)
            End Try
        End Sub

    End Class
End Namespace
