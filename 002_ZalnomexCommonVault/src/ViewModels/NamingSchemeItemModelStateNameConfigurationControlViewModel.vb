' View model for the model-state-name item's configuration control, exposing the model as
' Configuration. The parameterless constructor leaves Configuration Nothing until a model is
' assigned.
Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels

    Public Class NamingSchemeItemModelStateNameConfigurationControlViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Property Configuration As NamingSchemeItemModelStateName

        Public Sub New()
        End Sub

        Public Sub New(model As NamingSchemeItemModelStateName)
            Me.Configuration = model
        End Sub
    End Class
End Namespace
