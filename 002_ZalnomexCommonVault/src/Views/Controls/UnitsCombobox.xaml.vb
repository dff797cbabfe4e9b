' Vault extension control for picking a unit for one named property of an entity. Initialize
' records the entity and property name, then passes both, with the control itself, to the view
' model. Value reports the chosen unit, or the typed text when nothing is selected. CommitValue
' has an empty body.
Imports System.ComponentModel
Imports System.Windows.Controls
Imports System.Windows
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Vault.Interfaces
Imports Zalnomex.Common.Vault.Views.Controls
Imports Zalnomex.Common.Vault.ViewModels
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities

Namespace Views.Controls
Partial Public Class UnitsCombobox
    Implements IVaultControlExtension2

    Friend DataType As InputValidationRule


    Public Property PropertyName As String Implements IVaultControlExtension2.PropertyName
    Public Property Entity As IEntity Implements IVaultControlExtension2.Entity

    ''' <summary>
    ''' The selected unit wins over typed text. With no selection and "  mm " typed, this returns
    ''' "mm". If Text is Nothing, the null-conditional returns Nothing instead of throwing.
    ''' </summary>
    Public ReadOnly Property Value As Object Implements IVaultControlExtension.Value
        Get
            If ViewModel.SelectedUnit IsNot Nothing Then
                Return ViewModel.SelectedUnit.Name
            Else
                Return Me.UnitsCombobox.Text?.Trim
            End If
        End Get
    End Property

    Public Property IsEditable() As Boolean
        Get
            Return UnitsCombobox.IsEditable
        End Get
        Set(ByVal value As Boolean)
            UnitsCombobox.IsEditable = value
        End Set
    End Property

    Public Property ViewModel As UnitsComboboxViewModel

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ViewModel = New UnitsComboboxViewModel()
        DataContext = ViewModel
    End Sub

    ''' <summary>
    ''' Entity and PropertyName are set first, so both are in place when the view model receives
    ''' this control.
    ''' </summary>
    Public Sub Initialize(ByVal ent As IEntity, propertyName As String)
        Entity = ent
        Me.PropertyName = propertyName
        ViewModel.Initialize(Me, ent, propertyName)
    End Sub

    Public Sub CommitValue() Implements IVaultControlExtension.CommitValue
    End Sub

End Class
End Namespace
