Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels
Imports System.Windows.Controls

Namespace Views.Controls

    ''' <summary>
    ''' Interaction logic for JobGroupConfigurationControl.xaml
    ''' </summary>
    Public Class JobGroupConfigurationControl

#Region "Properties Control"

        Public Property ViewModel As JobGroupConfigurationControlViewModel

#End Region

#Region "Constructors"

        Public Sub New()

            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            Me.ViewModel = New JobGroupConfigurationControlViewModel(Me)

            Me.DataContext = Me.ViewModel

        End Sub

#End Region
        ''' <summary>
        ''' SelectedItems cannot be bound, so each change copies the selection into the view model
        ''' as a new array.
        ''' </summary>
        Private Sub ListView_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)

            Dim selection As System.Collections.IList = DirectCast(sender, ListView).SelectedItems
            ' OfType skips items that are not JobGroup; an empty selection yields an empty array,
            ' not Nothing.
            Me.ViewModel.SelectedJobGroups = selection.OfType(Of JobGroup).ToArray
        End Sub
    End Class

End Namespace
