' View model for the base item's configuration control. Its constructor ignores the control it
' receives, so Configuration stays Nothing until set from outside.
Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels

    Public Class NamingSchemeItemBaseConfigurationControlViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Property Configuration As NamingSchemeItemBase

        Sub New(mainControl As NamingSchemeItemBaseConfigurationControl)
        End Sub

    End Class
End Namespace
