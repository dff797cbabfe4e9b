Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels

    ''' <summary>
    ''' Represents the view model for the JobProcessorsConfiguration entity which is configurable for <seealso cref="VaultConfigurationContainer.JobProcessorContainers"/>.
    ''' </summary>
    Public Class JobProcessorsConfigurationControlViewModel
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' No code here raises this event. With PropertyChanged.Fody in the build, notifications
        ''' are woven into the property setters, so the bindings still see changes made to these
        ''' properties.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Properties"

        ''' <summary>
        ''' Gets or sets all controls which are available within the current UI for the currently selected job processor.
        ''' </summary>
        Public Property Controls As New ObservableCollection(Of Object)

        ''' <summary>
        ''' Gets or sets the value behind <seealso cref="SelectedJobProcessorContainer"/>.
        ''' </summary>
        Private Property _selectedJobProcessorContainer As JobProcessorContainer

        ''' <summary>
        ''' Gets or sets the current JobProcessorContainer context.
        ''' </summary>
        Public Property SelectedJobProcessorContainer As JobProcessorContainer
            Get
                Return _selectedJobProcessorContainer
            End Get
            Set(ByVal value As JobProcessorContainer)
                ' Selecting the same container again returns here, so its current processor and
                ' editing controls are not rebuilt.
                If Equals(_selectedJobProcessorContainer, value) Then Return
                _selectedJobProcessorContainer = value

                If _selectedJobProcessorContainer IsNot Nothing Then
                    Controls.Clear()
                    _selectedJobProcessor = Nothing
                    ' An empty container yields Nothing, which leaves the editor without controls.
                    Dim firstJobProcessor = _selectedJobProcessorContainer.JobProcessors.FirstOrDefault
                    ' JobProcessors is not typed as JobProcessorBase, so an entry of any other
                    ' type is treated like an empty container rather than being cast.
                    If (firstJobProcessor Is Nothing OrElse TypeOf firstJobProcessor Is JobProcessorBase) Then
                        SelectedJobProcessor = DirectCast(firstJobProcessor, JobProcessorBase)
                    Else
                        SelectedJobProcessor = Nothing
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the selected jobprocessors of current SelectedJobProcessorContainer context.
        ''' </summary>
        Public Property SelectedJobProcessors As IEnumerable(Of JobProcessorBase) = Enumerable.Empty(Of JobProcessorBase)

        ''' <summary>
        ''' Gets or sets the current JobProcessor context.
        ''' </summary>
        Private Property _selectedJobProcessor As JobProcessorBase

        ''' <summary>
        ''' Gets or sets the current JobProcessor context.
        ''' </summary>
        Public Property SelectedJobProcessor As JobProcessorBase
            Get
                Return _selectedJobProcessor
            End Get
            Set(ByVal value As JobProcessorBase)
                If Equals(_selectedJobProcessor, value) Then Return
                _selectedJobProcessor = value

                ' Clearing comes before the null check, so selecting Nothing always leaves the
                ' editor empty.
                Controls.Clear()
                If _selectedJobProcessor IsNot Nothing Then
                    ' The editor shows only the controls built for the current processor. Controls
                    ' from the previous selection were cleared just above.
                    For Each control In Services.ConfigurationService.ToCommonConfigurationControls(_selectedJobProcessor)
                        Controls.Add(control)
                    Next
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets a value whether the save button of <seealso cref="ConfigurationWindow"/> should be enabled.
        ''' </summary>
        Public Property SaveJobProcessorsEnabled As Boolean = True

        ''' <summary>
        ''' Gets or sets the UI reference which is currently used for this specific view model.
        ''' </summary>
        Public Property MainControl As JobProcessorConfigurationControl

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Creates a new instance of <seealso cref="JobProcessorsConfigurationControlViewModel"/>.
        ''' </summary>
        Public Sub New(mainControl As JobProcessorConfigurationControl)
            Me.MainControl = mainControl
        End Sub

#End Region

#Region "Commands"

        ''' <summary>
        ''' Gets the relay command which handles action of type <seealso cref="AddJobProcessor"/>
        ''' </summary>
        ''' <value>The relay command which handles action of type <seealso cref="AddJobProcessor"/></value>
        ''' <remarks>As soon as the command is invoked, action of type <seealso cref="AddJobProcessor"/> is performed.</remarks>
        Public ReadOnly Property AddJobProcessorCommand As RelayCommand
            Get
                ' The command is built only while the backing field is Nothing. AssignCommand
                ' receives the field together with the new command. The same pattern backs the
                ' remove and move commands below.
                Return If(_addJobProcessorCommand, ProcessService.AssignCommand(_addJobProcessorCommand, New RelayCommand(AddressOf AddJobProcessor)))
            End Get
        End Property
        Private _addJobProcessorCommand As RelayCommand

        ''' <summary>
        ''' Adds a new JobProcessor.
        ''' </summary>
        Private Sub AddJobProcessor()
            ' Without a container there is no list to add to, so the command does nothing.
            If SelectedJobProcessorContainer IsNot Nothing Then
                SelectedJobProcessorContainer.JobProcessors.Add(Services.ConfigurationService.ToNewCommonConfiguration(SelectedJobProcessorContainer.Name))
                ' The new entry is appended at the end, so Last picks it and its controls are
                ' shown straight away.
                SelectedJobProcessor = SelectedJobProcessorContainer.JobProcessors.Last
            End If
        End Sub

        ''' <summary>
        ''' Gets the relay command which handles action of type <seealso cref="RemoveJobProcessor"/>
        ''' </summary>
        ''' <value>The relay command which handles action of type <seealso cref="RemoveJobProcessor"/></value>
        ''' <remarks>As soon as the command is invoked, action of type <seealso cref="RemoveJobProcessor"/> is performed.</remarks>
        Public ReadOnly Property RemoveJobProcessorCommand As RelayCommand
            Get
                Return If(_removeJobProcessorCommand, ProcessService.AssignCommand(_removeJobProcessorCommand, New RelayCommand(AddressOf RemoveJobProcessor)))
            End Get
        End Property
        Private _removeJobProcessorCommand As RelayCommand

        ''' <summary>
        ''' Removes the currently selected JobProcessor.
        ''' </summary>
        Private Sub RemoveJobProcessor()
            ' The guard checks the single selection, but the removal acts on the multi-selection.
            ' With SelectedJobProcessors empty, nothing is removed.
            If SelectedJobProcessor IsNot Nothing Then
                ' ToList takes a snapshot first. Removing from JobProcessors then cannot disturb
                ' the enumeration when the selection is drawn from that same list.
                SelectedJobProcessors.ToList.ForEach(Sub(x) SelectedJobProcessorContainer.JobProcessors.Remove(x))
                ' Selection falls back to the first remaining entry, or to Nothing once the list
                ' is empty, which also clears Controls.
                SelectedJobProcessor = SelectedJobProcessorContainer.JobProcessors.FirstOrDefault()
            End If
        End Sub

        ''' <summary>
        ''' Gets the relay command which handles action of type <seealso cref="MoveJobProcessorUp"/>
        ''' </summary>
        ''' <value>The relay command which handles action of type <seealso cref="MoveJobProcessorUp"/></value>
        ''' <remarks>As soon as the command is invoked, action of type <seealso cref="MoveJobProcessorUp"/> is performed.</remarks>
        Public ReadOnly Property MoveJobProcessorUpCommand As RelayCommand
            Get
                Return If(_moveJobProcessorUpCommand, ProcessService.AssignCommand(_moveJobProcessorUpCommand, New RelayCommand(AddressOf MoveJobProcessorUp)))
            End Get
        End Property
        Private _moveJobProcessorUpCommand As RelayCommand

        ''' <summary>
        ''' Moves the selected jobprocessor up.
        ''' </summary>
        Private Sub MoveJobProcessorUp()
            If SelectedJobProcessor IsNot Nothing Then
                ' Only the single selected processor moves, even when several are selected.
                CollectionService.MoveUp(Of Object)(SelectedJobProcessor, SelectedJobProcessorContainer.JobProcessors)
            End If
        End Sub

        ''' <summary>
        ''' Gets the relay command which handles action of type <seealso cref="MoveJobProcessorDown"/>
        ''' </summary>
        ''' <value>The relay command which handles action of type <seealso cref="MoveJobProcessorDown"/></value>
        ''' <remarks>As soon as the command is invoked, action of type <seealso cref="MoveJobProcessorDown"/> is performed.</remarks>
        Public ReadOnly Property MoveJobProcessorDownCommand As RelayCommand
            Get
                Return If(_moveJobProcessorDownCommand, ProcessService.AssignCommand(_moveJobProcessorDownCommand, New RelayCommand(AddressOf MoveJobProcessorDown)))
            End Get
        End Property
        Private _moveJobProcessorDownCommand As RelayCommand

        ''' <summary>
        ''' Moves the selected jobprocessor down.
        ''' </summary>
        Private Sub MoveJobProcessorDown()
            If SelectedJobProcessor IsNot Nothing Then
                ' Like moving up, this moves only SelectedJobProcessor, not the whole
                ' multi-selection.
                CollectionService.MoveDown(Of Object)(SelectedJobProcessor, SelectedJobProcessorContainer.JobProcessors)
            End If
        End Sub

#End Region

    End Class

End Namespace
