' Creates a FileComboboxViewModel when the control is built and makes it the DataContext that the
' control's bindings resolve against.
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.ViewModels
Imports System.Windows
Imports System.Windows.Controls

Namespace Views.Controls

    Public Class FileCombobox

#Region "Properties Control"

        Public Property ViewModel As FileComboboxViewModel

#End Region


#Region "Constructors"

        Public Sub New()

            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            Me.ViewModel = New FileComboboxViewModel()

            ' Assigning ViewModel later does not update DataContext, so both must be changed
            ' together.
            Me.DataContext = Me.ViewModel

        End Sub

#End Region

    End Class

End Namespace
