' Backs a configuration screen where users group job queuers into named menu containers and edit
' each queuer's jobs. Selecting a container fills in its default entity classes and then selects
' its first job queuer. Selecting a job queuer hands its jobs to the job configuration control
' held by MainControl and rebuilds the settings controls for that queuer. Commands add, remove and
' reorder containers and queuers, and export or import the whole container list as JSON.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Common.Vault.Views.Controls
Imports Microsoft.Win32

Namespace ViewModels
Public Class JobQueuerConfigurationControlViewModel
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Properties"
#Region "General"
    ''' <summary>
    ''' Set once by the constructor; the SelectedJobQueuer setter reaches the job editor through
    ''' MainControl.JobConfigurationControl.ViewModel, so it must not be Nothing when a queuer is
    ''' selected.
    ''' </summary>
    Public Property MainControl As JobQueuerConfigurationControl
    Public Property JobQueuerMenuContainers As New ObservableCollection(Of JobQueuerMenuContainer)
    ''' <summary>
    ''' Holds whatever ConfigurationService.ToCommonConfigurationControls yields for the selected
    ''' queuer; it is cleared and refilled on every change of SelectedJobQueuer.
    ''' </summary>
    Public Property JobQueuerControls As New ObservableCollection(Of Object)

#End Region

#Region "JobQueuerMenuContainer"
    Public Property SelectedJobQueuerMenuContainer As JobQueuerMenuContainer
        Get
            Return _selectedJobQueuerMenuContainer
        End Get
        Set(ByVal value As JobQueuerMenuContainer)
            ' Reselecting the same container returns early, so the entity class checks and the
            ' reset of SelectedJobQueuer run only on a real change.
            If Equals(_selectedJobQueuerMenuContainer, value) Then Return
            _selectedJobQueuerMenuContainer = value

            ' Each class is added only if its ClassId is absent, so selecting a container again
            ' never duplicates entries and keeps any existing ClassIdChecked state.
            If _selectedJobQueuerMenuContainer IsNot Nothing Then
                If Not _selectedJobQueuerMenuContainer.EntityClasses.Any(Function(x) x.ClassId = "FILE") Then
                    _selectedJobQueuerMenuContainer.EntityClasses.Add(New EntityClass("FILE"))
                End If

                If Not _selectedJobQueuerMenuContainer.EntityClasses.Any(Function(x) x.ClassId = "FLDR") Then
                    _selectedJobQueuerMenuContainer.EntityClasses.Add(New EntityClass("FLDR"))
                End If

                ' CO, ITEM and custom entity classes are added only on a professional connection;
                ' other connections get FILE and FLDR alone.
                If VaultService.Instance.IsProfessional Then
                    If Not _selectedJobQueuerMenuContainer.EntityClasses.Any(Function(x) x.ClassId = "CO") Then
                        _selectedJobQueuerMenuContainer.EntityClasses.Add(New EntityClass("CO"))
                    End If

                    If Not _selectedJobQueuerMenuContainer.EntityClasses.Any(Function(x) x.ClassId = "ITEM") Then
                        _selectedJobQueuerMenuContainer.EntityClasses.Add(New EntityClass("ITEM"))
                    End If


                    Dim customEntityDefinitions = VaultService.Instance.Connection.WebServiceManager.CustomEntityService.GetAllCustomEntityDefinitions()
                    For Each customEntityDefinition In customEntityDefinitions
                        ' Custom entities are matched by InternalId against the definition's Name,
                        ' while the new EntityClass is built from the display name.
                        If Not _selectedJobQueuerMenuContainer.EntityClasses.Any(Function(x) x.InternalId = customEntityDefinition.Name) Then
                            _selectedJobQueuerMenuContainer.EntityClasses.Add(New EntityClass(customEntityDefinition.DispName) With {.InternalId = customEntityDefinition.Name})
                        End If

                    Next
                End If


                ' Assigning through the property, not the field, runs the SelectedJobQueuer
                ' setter; a container with no queuers yields Nothing, which just clears
                ' JobQueuerControls.
                SelectedJobQueuer = _selectedJobQueuerMenuContainer.JobQueuers.FirstOrDefault
            End If
        End Set
    End Property
    Private Property _selectedJobQueuerMenuContainer As JobQueuerMenuContainer
#End Region

#Region "JobQueuer"
    ''' <summary>
    ''' Starts empty so RemoveJobQueuer can call ToList on it before any multi-selection has been
    ''' set.
    ''' </summary>
    Public Property SelectedJobQueuers As IEnumerable(Of JobQueuerBase) = Enumerable.Empty(Of JobQueuerBase)
    Public Property SelectedJobQueuer As JobQueuerBase
        Get
            Return _selectedJobQueuer
        End Get
        Set(ByVal value As JobQueuerBase)
            If Equals(_selectedJobQueuer, value) Then Return
            _selectedJobQueuer = value
            ' Controls are cleared before the Nothing check, so deselecting leaves the settings
            ' panel empty.
            JobQueuerControls.Clear()
            If _selectedJobQueuer IsNot Nothing Then
                ' The job editor gets the queuer's own Jobs collection, and its first job, or
                ' Nothing, is selected.
                MainControl.JobConfigurationControl.ViewModel.Jobs = _selectedJobQueuer.Jobs
                MainControl.JobConfigurationControl.ViewModel.SelectedJob = _selectedJobQueuer.Jobs.FirstOrDefault

                For Each JobQueuerControl In Zalnomex.Common.Vault.Services.ConfigurationService.ToCommonConfigurationControls(_selectedJobQueuer)
                    JobQueuerControls.Add(JobQueuerControl)
                Next
            End If


        End Set
    End Property
    Private Property _selectedJobQueuer As JobQueuerBase
#End Region

#End Region

#Region "Ctor"
    Public Sub New(ByVal mainControl As JobQueuerConfigurationControl)
        Me.MainControl = mainControl
    End Sub
#End Region

#Region "JobQueuer"
    Public ReadOnly Property AddJobQueuerCommand As RelayCommand
        Get
            ' If short-circuits, so a command is built and given to ProcessService.AssignCommand
            ' only while the backing field is Nothing; the same pattern backs every command below.
            Return If(_AddJobQueuerCommand, ProcessService.AssignCommand(_AddJobQueuerCommand, New RelayCommand(AddressOf AddJobQueuer)))
        End Get
    End Property
    Private _AddJobQueuerCommand As RelayCommand
    Private Sub AddJobQueuer()

        If SelectedJobQueuerMenuContainer Is Nothing Then Return

        Dim getStringFromUser = DialogService.GetStringFromUser("Enter name", Nothing)
        ' Cancelling the name dialog leaves the container unchanged.
        If getStringFromUser.Item1 <> DialogResult.Ok Then Return
        SelectedJobQueuerMenuContainer.JobQueuers.Add(New JobQueuerBase(getStringFromUser.Item2))
        ' The new queuer is the last entry, so LastOrDefault selects it; with two existing
        ' queuers, adding one named X makes X the third and selected.
        SelectedJobQueuer = SelectedJobQueuerMenuContainer.JobQueuers.LastOrDefault
    End Sub

    Public ReadOnly Property RemoveJobQueuerCommand As RelayCommand
        Get
            Return If(_RemoveJobQueuerCommand, ProcessService.AssignCommand(_RemoveJobQueuerCommand, New RelayCommand(AddressOf RemoveJobQueuer)))
        End Get
    End Property
    Private _RemoveJobQueuerCommand As RelayCommand
    Private Sub RemoveJobQueuer()

        If SelectedJobQueuer Is Nothing Then Return
        ' Removes every queuer in SelectedJobQueuers, not just SelectedJobQueuer; ToList takes a
        ' snapshot first so removing items does not disturb the sequence being enumerated. With A,
        ' B and C and B and C selected, only A remains and is then selected.
        SelectedJobQueuers.ToList.ForEach(Sub(x) SelectedJobQueuerMenuContainer.JobQueuers.Remove(x))
        SelectedJobQueuer = SelectedJobQueuerMenuContainer.JobQueuers.FirstOrDefault

    End Sub
#End Region

#Region "JobQueuerMenuContainer"
    Public ReadOnly Property AddJobQueuerMenuContainerCommand As RelayCommand
        Get
            Return If(_AddJobQueuerMenuContainerCommand, ProcessService.AssignCommand(_AddJobQueuerMenuContainerCommand, New RelayCommand(AddressOf AddJobQueuerMenuContainer)))
        End Get
    End Property
    Private _AddJobQueuerMenuContainerCommand As RelayCommand
    Private Sub AddJobQueuerMenuContainer()
        Dim getStringFromUser = DialogService.GetStringFromUser("Enter name", Nothing)
        If getStringFromUser.Item1 <> DialogResult.Ok Then Return
        JobQueuerMenuContainers.Add(New JobQueuerMenuContainer(getStringFromUser.Item2))
        ' Selecting the new container through the property triggers the entity class defaults and
        ' clears the queuer selection, since a new container has no queuers.
        SelectedJobQueuerMenuContainer = JobQueuerMenuContainers.Last
    End Sub

    Public ReadOnly Property RemoveJobQueuerMenuContainerCommand As RelayCommand
        Get
            Return If(_RemoveJobQueuerMenuContainerCommand, ProcessService.AssignCommand(_RemoveJobQueuerMenuContainerCommand, New RelayCommand(AddressOf RemoveJobQueuerMenuContainer)))
        End Get
    End Property
    Private _RemoveJobQueuerMenuContainerCommand As RelayCommand
    Private Sub RemoveJobQueuerMenuContainer()
        If SelectedJobQueuerMenuContainer Is Nothing Then Return
        JobQueuerMenuContainers.Remove(SelectedJobQueuerMenuContainer)
        ' After removal the first remaining container is selected, or Nothing when the list is
        ' empty.
        SelectedJobQueuerMenuContainer = JobQueuerMenuContainers.FirstOrDefault
    End Sub

    Public ReadOnly Property ExportJobQueuersCommand As RelayCommand
        Get
            Return If(_exportJobQueuersCommand, ProcessService.AssignCommand(_exportJobQueuersCommand, New RelayCommand(AddressOf ExportJobQueuers)))
        End Get
    End Property
    Private _exportJobQueuersCommand As RelayCommand

    Private Sub ExportJobQueuers()
        ' An empty list returns early, so no file is written.
        If Not JobQueuerMenuContainers.Any Then Return
        Dim sfd As New SaveFileDialog

        ' ShowDialog returns a nullable Boolean; a cancelled or closed dialog gives False and
        ' nothing is saved.
        If sfd.ShowDialog Then
            Zalnomex.Common.Services.ConfigurationService.SerializeToJsonString(JobQueuerMenuContainers, sfd.FileName)
        End If

    End Sub

    Public ReadOnly Property ImportJobQueuersCommand As RelayCommand
        Get
            Return If(_ImportJobQueuersCommand, ProcessService.AssignCommand(_ImportJobQueuersCommand, New RelayCommand(AddressOf ImportJobQueuers)))
        End Get
    End Property
    Private _ImportJobQueuersCommand As RelayCommand



    ''' <summary>
    ''' Returns True when any condition in any of the job's condition lists names a property whose
    ''' DispName matches no entry in VaultService.Instance.AllPropertyDefinitions; matching is by
    ''' display name only.
    ''' </summary>
    Private Function ContainsUnknownProperty(job As JobBase) As Boolean
        Return job.ConditionLists.Any(Function(x) x.Conditions.Any(Function(x2) VaultService.Instance.AllPropertyDefinitions.Any(Function(x3) x3.DispName = x2.PropertyDefinition.DispName) = False))
    End Function

    Private Sub ImportJobQueuers()

        Dim ofd As New OpenFileDialog With {.Multiselect = False}
        If Not ofd.ShowDialog.GetValueOrDefault Then Return

        ' Loaded containers are appended to JobQueuerMenuContainers; existing containers are kept
        ' and duplicates are not checked.
        Dim loadedJobQueuerMenuContainers = Zalnomex.Common.Services.ConfigurationService.DeserializeJsonStringFromDisc(Of ObservableCollection(Of JobQueuerMenuContainer))(ofd.FileName)

        Dim unknownProperties As New List(Of JobBase)

        'ensure all entities of the jobQueuerMenuContainer exists
        For Each jobQueuerMenuContainer In loadedJobQueuerMenuContainers

            ' On a non-professional connection, a container with ITEM or CO checked is skipped
            ' entirely and never added.
            If Not VaultService.Instance.IsProfessional Then
                If jobQueuerMenuContainer.EntityClasses.Any(Function(x) (x.ClassId = "ITEM" AndAlso x.ClassIdChecked) OrElse (x.ClassId = "CO" AndAlso x.ClassIdChecked)) Then Continue For
            End If

            For Each jobQueuer In jobQueuerMenuContainer.JobQueuers
                For Each job In jobQueuer.Jobs
                    Try
#Disable Warning BC42016
                        ' Each job's condition lists are reloaded against the connected vault
                        ' before its container is added.
                        VaultService.Instance.ReloadPropertyConditionLists(job.ConditionLists)
#Enable Warning BC42016
                    Catch ex As Exception
                        ' The first failure aborts the import with a new exception carrying the
                        ' formatted message; containers already appended stay in the list, and the
                        ' rest are not processed.
                        Throw New Exception($"Failed import: {ex.Message.ToErrorDescription}")
                    End Try
                Next

            Next

            JobQueuerMenuContainers.Add(jobQueuerMenuContainer)
        Next

    End Sub

    Public ReadOnly Property MoveJobQueuerMenuContainerUpCommand As RelayCommand
        Get
            Return If(_MoveJobQueuerMenuContainerUpCommand, ProcessService.AssignCommand(_MoveJobQueuerMenuContainerUpCommand, New RelayCommand(AddressOf MoveJobQueuerMenuContainerUp)))
        End Get
    End Property
    Private _MoveJobQueuerMenuContainerUpCommand As RelayCommand
    Private Sub MoveJobQueuerMenuContainerUp()
        ' CollectionService receives both the selected container and its owning list; the same
        ' pair is passed for moving down.
        CollectionService.MoveUp(SelectedJobQueuerMenuContainer, JobQueuerMenuContainers)
    End Sub

    Public ReadOnly Property MoveJobQueuerMenuContainerDownCommand As RelayCommand
        Get
            Return If(_MoveJobQueuerMenuContainerDownCommand, ProcessService.AssignCommand(_MoveJobQueuerMenuContainerDownCommand, New RelayCommand(AddressOf MoveJobQueuerMenuContainerDown)))
        End Get
    End Property
    Private _MoveJobQueuerMenuContainerDownCommand As RelayCommand
    Private Sub MoveJobQueuerMenuContainerDown()
        CollectionService.MoveDown(SelectedJobQueuerMenuContainer, JobQueuerMenuContainers)
    End Sub

    Public ReadOnly Property MoveJobQueuerUpCommand As RelayCommand
        Get
            Return If(_MoveJobQueuerUpCommand, ProcessService.AssignCommand(_MoveJobQueuerUpCommand, New RelayCommand(AddressOf MoveJobQueuerUp)))
        End Get
    End Property
    Private _MoveJobQueuerUpCommand As RelayCommand
    Private Sub MoveJobQueuerUp()
        ' The queuer is moved within the selected container's JobQueuers, so this needs a selected
        ' container.
        CollectionService.MoveUp(SelectedJobQueuer, SelectedJobQueuerMenuContainer.JobQueuers)
    End Sub

    Public ReadOnly Property MoveJobQueuerDownCommand As RelayCommand
        Get
            Return If(_MoveJobQueuerDownCommand, ProcessService.AssignCommand(_MoveJobQueuerDownCommand, New RelayCommand(AddressOf MoveJobQueuerDown)))
        End Get
    End Property
    Private _MoveJobQueuerDownCommand As RelayCommand
    Private Sub MoveJobQueuerDown()
        CollectionService.MoveDown(SelectedJobQueuer, SelectedJobQueuerMenuContainer.JobQueuers)
    End Sub


#End Region

End Class
End Namespace
