Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls

    ''' <summary>
    ''' Interaction logic for JobParameterAddControl.xaml
    ''' </summary>
    Public Class JobParameterAddControl

#Region "Properties Control"

        Public Property ViewModel As JobParameterAddControlViewModel

#End Region
#Region "Constructors"

        ''' <summary>
        ''' The view model receives this control and is built after InitializeComponent, so the XAML
        ''' elements already exist.
        ''' </summary>
        Public Sub New()

            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            Me.ViewModel = New JobParameterAddControlViewModel(Me)

            Me.DataContext = Me.ViewModel

        End Sub

#End Region

    End Class

End Namespace
