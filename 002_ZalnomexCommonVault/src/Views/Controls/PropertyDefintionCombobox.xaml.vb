' Code-behind for a property combo box that creates its own view model and binds it as the data
' context. IsEditable passes through to the inner combo box, so callers can turn free-text entry
' on or off.
Imports System.Windows.Controls
Imports System.Windows

Namespace Views.Controls
Partial Public Class PropertyDefintionCombobox
    Public ViewModel As ViewModels.PropertyDefinitionComboboxViewModel

    Public Sub New()
        'Required for the VB XAML Compiler
        InitializeComponent()

        ViewModel = New ViewModels.PropertyDefinitionComboboxViewModel()
        DataContext = ViewModel
    End Sub

    ''' <summary>
    ''' Nothing is stored here; the inner control holds the value.
    ''' </summary>
    Public Property IsEditable() As Boolean
        Get
            Return PropertyDefinitionCombobox.IsEditable
        End Get
        Set(ByVal value As Boolean)
            PropertyDefinitionCombobox.IsEditable = value
        End Set
    End Property
End Class
End Namespace
