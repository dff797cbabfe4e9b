' Holds the state behind a change-order pre-processor configuration control: the control it
' belongs to and the configuration object being edited. Changes to either are announced through
' PropertyChanged so that bindings refresh. The constructor only stores the control, so
' Configuration stays Nothing until a caller assigns it. The public Configuration property writes
' through a private property that owns the backing field, and both layers raise notifications.
Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
    Public Class JobProcessorPreProcessorChangeOrderConfigurationControlViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        '--------------------------------------------------------------------------------------------
        '----------------------------------------- MainControl --------------------------------------
        '--------------------------------------------------------------------------------------------

        ''' <summary>
        ''' Specifies the currently active pipeline operation configuration control
        ''' </summary>
        Public Property MainControl() As JobProcessorPreProcessorChangeOrderConfigurationControl
            Get
                Return _MainControl
            End Get
            Set(value As JobProcessorPreProcessorChangeOrderConfigurationControl)
                ' Exits when the new value counts as equal to the current one, for example the
                ' same instance or Nothing replacing Nothing, so rebinding raises no needless
                ' event.
                If Equals(_MainControl, value) Then Exit Property
                _MainControl = value
                OnPropertyChanged(NameOf(MainControl))
            End Set
        End Property
        Private _MainControl As JobProcessorPreProcessorChangeOrderConfigurationControl

        '--------------------------------------------------------------------------------------------
        '---------------------------------------- Configuration -------------------------------------
        '--------------------------------------------------------------------------------------------

        ''' <summary>
        ''' Specifies the currently active pipeline operation configuration
        ''' </summary>
        Private Property _configuration As JobProcessorPreProcessorChangeOrder
            Get
                Return __configuration
            End Get
            Set(value As JobProcessorPreProcessorChangeOrder)
                ' The private layer owns the backing field; a real change notifies both the public
                ' name and its own name, so bindings to either one are refreshed.
                If Equals(__configuration, value) Then Exit Property
                __configuration = value
                OnPropertyChanged(NameOf(Configuration))
                OnPropertyChanged(NameOf(_configuration))
            End Set
        End Property
        Private __configuration As JobProcessorPreProcessorChangeOrder

        Public Property Configuration As JobProcessorPreProcessorChangeOrder
            Get
                Return _configuration
            End Get
            Set(value As JobProcessorPreProcessorChangeOrder)
                ' Compares through the getter, which reads the same field as the private setter;
                ' on an unequal value the private setter has already notified Configuration before
                ' the line below runs.
                If Equals(Configuration, value) Then Exit Property
                _configuration = value
                OnPropertyChanged(NameOf(Configuration))
            End Set
        End Property

        ''' <summary>
        ''' Only the control is stored here; the configuration must be assigned afterwards by
        ''' whoever creates this view model.
        ''' </summary>
        Public Sub New(mainControl As JobProcessorPreProcessorChangeOrderConfigurationControl)
            Me.MainControl = mainControl
        End Sub

        ''' <summary>
        ''' Raises the PropertyChanged event for the passed property
        ''' </summary>
        Protected Sub OnPropertyChanged(propertyName As String)
            ' RaiseEvent does nothing when no handler is attached, so setters may run before any
            ' view has subscribed.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
End Namespace
