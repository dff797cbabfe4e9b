' Holds the bindable state for an item pre-processor configuration control: a reference to that
' control and the configuration being edited. Every effective change is reported through
' PropertyChanged. Configuration is layered over a private property that owns the field and
' notifies both its own name and the public name. The constructor stores only the control, so the
' configuration has to be assigned separately after construction.
Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
    Public Class JobProcessorPreProcessorItemConfigurationControlViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        '--------------------------------------------------------------------------------------------
        '----------------------------------------- MainControl --------------------------------------
        '--------------------------------------------------------------------------------------------

        ''' <summary>
        ''' Specifies the currently active pipeline operation configuration control
        ''' </summary>
        Public Property MainControl() As JobProcessorPreProcessorItemConfigurationControl
            Get
                Return _MainControl
            End Get
            Set(value As JobProcessorPreProcessorItemConfigurationControl)
                ' Skips the assignment and the event when the incoming control equals the stored
                ' one.
                If Equals(_MainControl, value) Then Exit Property
                _MainControl = value
                OnPropertyChanged(NameOf(MainControl))
            End Set
        End Property
        Private _MainControl As JobProcessorPreProcessorItemConfigurationControl

        '--------------------------------------------------------------------------------------------
        '---------------------------------------- Configuration -------------------------------------
        '--------------------------------------------------------------------------------------------

        ''' <summary>
        ''' Specifies the currently active pipeline operation configuration
        ''' </summary>
        Private Property _configuration As JobProcessorPreProcessorItem
            Get
                Return __configuration
            End Get
            Set(value As JobProcessorPreProcessorItem)
                ' Returning early on an equal value keeps repeated assignments of the same
                ' configuration from triggering refreshes.
                If Equals(__configuration, value) Then Exit Property
                __configuration = value
                ' Notifying the public name here means that even a write to the private property
                ' refreshes bindings on Configuration.
                OnPropertyChanged(NameOf(Configuration))
                OnPropertyChanged(NameOf(_configuration))
            End Set
        End Property
        Private __configuration As JobProcessorPreProcessorItem

        Public Property Configuration As JobProcessorPreProcessorItem
            Get
                Return _configuration
            End Get
            Set(value As JobProcessorPreProcessorItem)
                ' Reads through the getter, so the check sees the field the private setter
                ' maintains; a genuine change is then notified by the private setter and again
                ' below.
                If Equals(Configuration, value) Then Exit Property
                _configuration = value
                OnPropertyChanged(NameOf(Configuration))
            End Set
        End Property

        ''' <summary>
        ''' Leaves Configuration as Nothing; callers set it once the model is available.
        ''' </summary>
        Public Sub New(mainControl As JobProcessorPreProcessorItemConfigurationControl)
            Me.MainControl = mainControl
        End Sub

        ''' <summary>
        ''' Raises the PropertyChanged event for the passed property
        ''' </summary>
        Protected Sub OnPropertyChanged(propertyName As String)
            ' Sender is this view model, and the argument carries the exact name passed in,
            ' including the private property's name.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
End Namespace
