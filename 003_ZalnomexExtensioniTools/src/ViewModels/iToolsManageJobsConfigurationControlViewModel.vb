Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Extension.iTools.Services

Namespace ViewModels
    ''' <summary>
    ''' Manage preScheduled jobs ViewModel
    ''' </summary>
    ''' <seealso cref="INotifyPropertyChanged" />
    Public Class iToolsManageJobsConfigurationControlViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Gets or sets the jobs.
        ''' </summary>
        ''' <value>
        ''' The jobs.
        ''' </value>
        Public Property Jobs As ObservableCollection(Of JobNameBase)

        ''' <summary>
        ''' Initializes a new instance of the <see cref="iToolsManageJobsConfigurationControlViewModel"/> class.
        ''' </summary>
        Public Sub New()
            ' The collection is read once, at construction. If ConfigurationService.Jobs is later
            ' replaced with a new collection, this view keeps showing the old one.
            Jobs = ConfigurationService.Jobs
        End Sub

    End Class
End Namespace
