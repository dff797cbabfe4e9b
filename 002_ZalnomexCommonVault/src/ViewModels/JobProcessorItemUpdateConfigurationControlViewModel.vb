' Wraps a JobProcessorItemUpdate for data binding and notifies listeners through PropertyChanged
' whenever the Configuration property is replaced.
Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels

  Public Class JobProcessorItemUpdateConfigurationControlViewModel

    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Starts with a fresh instance, so a view model built with the parameterless constructor
    ''' already holds a configuration.
    ''' </summary>
    Private _Configuration As New JobProcessorItemUpdate

    Public Property Configuration As JobProcessorItemUpdate
      Get
        Return _Configuration
      End Get
      Set(value As JobProcessorItemUpdate)
        ' Skips the assignment and the notification when the new value equals the current one.
        If Object.Equals(_Configuration, value) Then
          Return
        End If
        _Configuration = value
        OnPropertyChanged(New PropertyChangedEventArgs("Configuration"))
      End Set
    End Property

    Public Sub New()


    End Sub

    Public Sub New(ByVal model As JobProcessorItemUpdate)

      ' Goes through the property setter rather than the field, so the equality check and
      ' notification both apply.
      Configuration = model

    End Sub

    Protected Sub OnPropertyChanged(ByVal eventArgs As PropertyChangedEventArgs)

      ' Does nothing when no handler is attached.
      RaiseEvent PropertyChanged(Me, eventArgs)

    End Sub

  End Class

End Namespace
