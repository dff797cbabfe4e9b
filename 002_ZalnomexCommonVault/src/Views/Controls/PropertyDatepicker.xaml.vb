#Region "Imports"

Imports System.Windows
Imports System.Windows.Controls
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Vault.Interfaces
Imports Zalnomex.Common.Vault.ViewModels

#End Region

Namespace Views.Controls
Partial Public Class PropertyDatepicker : Implements IVaultControlExtension2


#Region "Properties"

    ''' <summary>
    ''' Defaults to Date. Initialize takes no validation rule, so nothing here changes it.
    ''' </summary>
    Public Shadows Property DataType As InputValidationRule = InputValidationRule.Date

    Public Property PropertyName As String Implements IVaultControlExtension2.PropertyName
    Public Property Entity As IEntity Implements IVaultControlExtension2.Entity
    Public Shadows Property ViewModel As PropertyDatepickerViewModel


    'Optional param-inst is required when we'd like to connect this control with a mapping control (PropInst is null when we didn't want to apply mapping.)
    Public Sub Initialize(ent As IEntity, propertyName As String, Optional propinst As PropInst = Nothing)
        ' Entity and PropertyName are set before the view model receives this control.
        Entity = ent
        Me.PropertyName = propertyName
        ViewModel.Initialize(Me, ent, propertyName, propinst)
    End Sub

    Public ReadOnly Property Value As Object Implements IVaultControlExtension.Value
        Get
            ' DateTime.MinValue counts as no date. An unset or MinValue selection returns Nothing,
            ' so only a real date reaches the caller.
            Return If(ViewModel.SelectedDate.HasValue AndAlso ViewModel.SelectedDate.Value <> DateTime.MinValue, ViewModel.SelectedDate, Nothing)
        End Get

    End Property

    Public Sub CommitValue() Implements IVaultControlExtension.CommitValue

    End Sub

#End Region

#Region "Constructor"

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Created here because Initialize calls into ViewModel without a null check.
        ViewModel = New PropertyDatepickerViewModel()
        Me.DataContext = ViewModel
        ' Add any initialization after the InitializeComponent() call.
    End Sub

#End Region


End Class
End Namespace
