Imports ACWM = Autodesk.Connectivity.WebServices
Imports ADSKD = Autodesk.DataManagement.Client.Framework
Imports ADSKV = Autodesk.DataManagement.Client.Framework.Vault
Imports RC = Zalnomex.Common
Imports RCI = Zalnomex.Common.Inventor
Imports RCM = Zalnomex.Common.Models
Imports RCV = Zalnomex.Common.Vault
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

Namespace ViewModels
    ''' <summary>
    ''' Only declares PropertyChanged, which WPF bindings subscribe to through
    ''' INotifyPropertyChanged.
    ''' </summary>
    Public Class FilePathConfigurationWindowViewModel
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Through the Implements clause, listeners holding this object as INotifyPropertyChanged
        ''' attach to this event. A raise passes PropertyChangedEventArgs naming the changed
        ''' property, and WPF takes a null or empty name to mean every property changed.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    End Class

End Namespace
