Imports Zalnomex.Common.ViewModels

Namespace Views.Controls
    ''' <summary>
    ''' Picks one of the local files the caller adds to ViewModel; each shows its icon and name.
    ''' </summary>
    Partial Public Class FileCombobox

        Public Property ViewModel As FileComboboxViewModel

        Public Property IconSize As Double = 16

        Public Property ItemHeight As Double = Double.NaN

        ''' <summary>
        ''' When set, the file last picked in any such combobox is picked again when it is offered.
        ''' </summary>
        Public Property IsSynchWithHistoryEnabled As Boolean
            Get
                Return ViewModel.IsSynchWithHistoryEnabled
            End Get
            Set(value As Boolean)
                ViewModel.IsSynchWithHistoryEnabled = value
            End Set
        End Property

        Public Sub New()
            ViewModel = New FileComboboxViewModel()
            InitializeComponent()
            DataContext = ViewModel
        End Sub
    End Class
End Namespace
