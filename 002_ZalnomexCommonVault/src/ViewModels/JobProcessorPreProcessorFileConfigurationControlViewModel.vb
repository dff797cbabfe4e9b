' Backs a file pre-processor configuration control with two bindable properties: the owning
' control and the configuration being edited. Each property raises PropertyChanged only when its
' value actually changes. The constructor stores just the control, so Configuration remains
' Nothing until a caller sets it.
Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
    Public Class JobProcessorPreProcessorFileConfigurationControlViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        '--------------------------------------------------------------------------------------------
        '----------------------------------------- MainControl --------------------------------------
        '--------------------------------------------------------------------------------------------

        ''' <summary>
        ''' Specifies the currently active pipeline operation configuration control
        ''' </summary>
        Public Property MainControl() As JobProcessorPreProcessorFileConfigurationControl
            Get
                Return _MainControl
            End Get
            Set(value As JobProcessorPreProcessorFileConfigurationControl)
                ' Equal values, such as the same control instance assigned again, leave the field
                ' alone and raise no event.
                If Equals(_MainControl, value) Then Exit Property
                _MainControl = value
                OnPropertyChanged(NameOf(MainControl))
            End Set
        End Property
        Private _MainControl As JobProcessorPreProcessorFileConfigurationControl

        '--------------------------------------------------------------------------------------------
        '-------------------------------------- Configuration ---------------------------------------
        '--------------------------------------------------------------------------------------------

        ''' <summary>
        ''' Specifies the currently active pipeline operation configuration
        ''' </summary>
        Public Property Configuration As JobProcessorPreProcessorFile
            Get
                Return _Configuration
            End Get
            Set(value As JobProcessorPreProcessorFile)
                ' This property uses a single backing field, so each real change raises exactly
                ' one notification. Assigning the current value, or Nothing over Nothing, returns
                ' before anything is raised.
                If Equals(_Configuration, value) Then Exit Property
                _Configuration = value
                OnPropertyChanged(NameOf(Configuration))
            End Set
        End Property
        Private _Configuration As JobProcessorPreProcessorFile

        ''' <summary>
        ''' Configuration is not set here and stays Nothing until assigned, so bindings must
        ''' tolerate a missing configuration at first.
        ''' </summary>
        Public Sub New(mainControl As JobProcessorPreProcessorFileConfigurationControl)
            Me.MainControl = mainControl
        End Sub

        ''' <summary>
        ''' Raises the PropertyChanged event for the passed property
        ''' </summary>
        Protected Sub OnPropertyChanged(propertyName As String)
            ' With no subscribers RaiseEvent is a no-op, so the setters work even before any
            ' binding exists.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
End Namespace
