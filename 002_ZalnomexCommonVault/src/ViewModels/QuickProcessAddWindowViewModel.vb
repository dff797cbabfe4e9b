' Backs the dialog for adding a quick process. It offers the list of new quick processes from the
' configuration service, tracks which one is chosen, and records how the dialog ended. The list is
' built on first read, and its first entry becomes the selection, so a bound view starts with an
' item already picked. The OK command marks the result as Ok and then closes the window given to
' the constructor, so the caller reads DialogResult and SelectedQuickProcess once that window has
' closed.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Views.Windows

Namespace ViewModels
    Public Class QuickProcessAddWindowViewModel : Implements INotifyPropertyChanged

#Region "Override PropertyChanged event"
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
#End Region

#Region "Dialog properties"
        ''' <summary>
        ''' Starts as Cancel, so closing the window any way other than through OkCommand reports
        ''' Cancel.
        ''' </summary>
        Private _DialogResult As DialogResult = DialogResult.Cancel
        Public Property DialogResult As DialogResult
            Get
                Return _DialogResult
            End Get
            Set(value As DialogResult)
                If _DialogResult = value Then Exit Property

                _DialogResult = value
            End Set
        End Property
#End Region


#Region "Main window Property"
        Private _MainWindow As QuickProcessAddWindow
        Public Property MainWindow As QuickProcessAddWindow
            Get
                Return _MainWindow
            End Get
            Set(value As QuickProcessAddWindow)
                If Equals(_MainWindow, value) Then Exit Property

                _MainWindow = value
            End Set
        End Property
#End Region

#Region "QuickProcess Properties"
        Private _SelectedQuickProcess As QuickProcessBase
        Public Property SelectedQuickProcess As QuickProcessBase
            Get
                Return _SelectedQuickProcess
            End Get
            Set(value As QuickProcessBase)
                If Equals(_SelectedQuickProcess, value) Then Exit Property

                _SelectedQuickProcess = value
            End Set
        End Property

        Private WithEvents _quickProcesses As ObservableCollection(Of QuickProcessBase)
        Public Property QuickProcesses As ObservableCollection(Of QuickProcessBase)
            Get
                ' The list is filled on first read. If the service returns no entries, the
                ' collection stays empty and SelectedQuickProcess becomes Nothing.
                If _quickProcesses Is Nothing Then
                    _quickProcesses = New ObservableCollection(Of QuickProcessBase)
                    Services.ConfigurationService.GetNewQuickPocessesList.ForEach(Sub(x)
                                                                             _quickProcesses.Add(x)
                                                                         End Sub)
                    SelectedQuickProcess = _quickProcesses.FirstOrDefault()
                End If
                Return _quickProcesses
            End Get
            Set(value As ObservableCollection(Of QuickProcessBase))
                ' The comparison goes through the getter, so setting a value while the field is
                ' still empty first loads the service list and preselects its first entry.
                If Equals(QuickProcesses, value) Then Exit Property

                _quickProcesses = value
            End Set
        End Property

#End Region
        Public Sub New(mainWindow As QuickProcessAddWindow)

            Me.MainWindow = mainWindow

        End Sub


        Private _okCommand As RelayCommand
        Public ReadOnly Property OkCommand As RelayCommand
            Get
                ' Returns the cached command when one exists; otherwise it builds one bound to
                ' OkClick through ProcessService.AssignCommand.
                Return If(_okCommand, ProcessService.AssignCommand(_okCommand, New RelayCommand(AddressOf OkClick)))
            End Get
        End Property

        Private Sub OkClick(x As Object)
            ' The result is set before Close, so it already reads Ok once the window has closed.
            DialogResult = DialogResult.Ok
            MainWindow.Close()
        End Sub

    End Class
End Namespace
