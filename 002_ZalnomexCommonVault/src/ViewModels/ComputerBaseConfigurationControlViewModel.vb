' Exposes one ComputerBase object as a settable property, with INotifyPropertyChanged support, for
' a view to bind to.
Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels
    Public Class ComputerBaseConfigurationControlViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' An auto-property, so assigning it does not raise PropertyChanged.
        ''' </summary>
        Public Property Configuration As ComputerBase

    End Class
End Namespace
