Imports System.ComponentModel
Imports Zalnomex.Extension.iTools.Models

Namespace ViewModels
    ''' <summary>
    ''' Holds the vault field edited by its configuration control. The parameterless constructor
    ''' leaves Configuration as Nothing.
    ''' </summary>
    Public Class DataCardPropertyVaultBaseConfigurationControlViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property Configuration As DataCardPropertyVaultBase

        Public Sub New()
        End Sub

    End Class
End Namespace
