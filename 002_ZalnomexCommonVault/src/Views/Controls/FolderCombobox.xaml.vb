' Wraps the inner EntityCombobox element in a control that has its own FolderComboboxViewModel as
' DataContext. The inner combo box's SelectionChanged is re-raised through the control's own
' event, with this control as sender.
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.ViewModels
Imports System.Windows
Imports System.Windows.Controls

Namespace Views.Controls

    Public Class FolderCombobox

#Region "Properties Control"

        Public Property ViewModel As FolderComboboxViewModel

#End Region


#Region "Constructors"

        Public Sub New()

            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            AddHandler EntityCombobox.SelectionChanged, Sub(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
                                                            ' Consumers see this control as the sender, while
                                                            ' the original event arguments pass through
                                                            ' unchanged.
                                                            RaiseEvent SelectionChanged(Me, e)
                                                        End Sub

            Me.ViewModel = New FolderComboboxViewModel()

            Me.DataContext = Me.ViewModel

        End Sub

#End Region


        Public Event SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)

    End Class

End Namespace
