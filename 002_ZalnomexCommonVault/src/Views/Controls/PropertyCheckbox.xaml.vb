#Region "Imports"

Imports System.Windows.Controls
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Vault.Interfaces
Imports Zalnomex.Common.Vault.ViewModels

#End Region

Namespace Views.Controls
Partial Public Class PropertyCheckbox : Implements IVaultControlExtension2


#Region "Properties"

    ''' <summary>
    ''' Set by Initialize. Value does not read it.
    ''' </summary>
    Public Property DataType As InputValidationRule

    Public Property PropertyName As String Implements IVaultControlExtension2.PropertyName
    Public Property Entity As IEntity Implements IVaultControlExtension2.Entity
    Public Property ViewModel As PropertyCheckboxViewModel


    'Optional param-inst is required when we'd like to connect this control with a mapping control (PropInst is null when we didn't want to apply mapping.)
    Public Sub Initialize(ent As IEntity, propertyName As String, Optional ByVal inputValidationRule As InputValidationRule = InputValidationRule.None, Optional propinst As PropInst = Nothing)
        Me.PropertyName = propertyName
        Me.DataType = inputValidationRule
        Me.Entity = ent
        ' PropertyName, DataType and Entity are set first, so they are already filled when the
        ' view model receives this control.
        ViewModel.Initialize(Me, ent, propertyName, inputValidationRule, propinst)
    End Sub

    Public ReadOnly Property Value As Object Implements IVaultControlExtension.Value
        Get
            ' Returned as is. Unlike the textbox control, DataType is not used to convert it.
            Return ViewModel.IsChecked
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
        ViewModel = New PropertyCheckboxViewModel()
        Me.DataContext = ViewModel
        ' Add any initialization after the InitializeComponent() call.
    End Sub

#End Region

End Class
End Namespace
