' Exposes one ComputerGroupBase object as a settable property, with INotifyPropertyChanged
' support, for a view to bind to.
Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels
    Public Class ComputerGroupBaseConfigurationControlViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' An auto-property, so assigning it does not raise PropertyChanged.
        ''' </summary>
        Public Property Configuration As ComputerGroupBase

    End Class
End Namespace
