' Backs a text input tied to one named property of an entity and exposes it through
' IVaultControlExtension2. The constructor creates a PropertyTextboxViewModel and binds it as
' DataContext. Initialize must run afterwards: it records the entity, property name and validation
' rule, then passes them and this control to the view model. Value converts the view model's text
' with StringService.TextToDataType using the stored rule. TextWrapping, AcceptsReturn, Background
' and Focus pass through to the element referenced as PropertyTextbox.
#Region "Imports"

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Vault.Interfaces
Imports Zalnomex.Common.Vault.ViewModels

#End Region

Namespace Views.Controls
Partial Public Class PropertyTextbox : Implements IVaultControlExtension2


#Region "Properties"

    ''' <summary>
    ''' Shadows hides any inherited member of this name; Initialize sets the rule and Value uses it
    ''' for conversion.
    ''' </summary>
    Friend Shadows DataType As InputValidationRule

    Public Property PropertyName As String Implements IVaultControlExtension2.PropertyName
    Public Property Entity As IEntity Implements IVaultControlExtension2.Entity
    Public Shadows ViewModel As PropertyTextboxViewModel


    'Optional param-inst is required when we'd like to connect this control with a mapping control (PropInst is null when we didn't want to apply mapping.)
    Public Sub Initialize(ent As IEntity, propertyName As String, Optional ByVal inputValidationRule As InputValidationRule = InputValidationRule.None, Optional propinst As PropInst = Nothing)
        Entity = ent
        Me.PropertyName = propertyName
        Me.DataType = inputValidationRule
        ViewModel.Initialize(Me, ent, propertyName, inputValidationRule, propinst)
    End Sub

    Public Property TextWrapping As TextWrapping
        Get
            Return PropertyTextbox.TextWrapping
        End Get
        Set(value As TextWrapping)
            PropertyTextbox.TextWrapping = value
        End Set
    End Property

    Public Property AcceptsReturn As Boolean
        Get
            Return PropertyTextbox.AcceptsReturn
        End Get
        Set(value As Boolean)
            PropertyTextbox.AcceptsReturn = value
        End Set
    End Property

    Public Overloads Property Background As Brush
        Get
            Return PropertyTextbox.Background
        End Get
        Set(value As Brush)
            PropertyTextbox.Background = value
        End Set
    End Property

    ''' <summary>
    ''' Overloads keeps the inherited Focus available, but this one sends focus to the inner text
    ''' element.
    ''' </summary>
    Public Overloads Sub Focus()
        PropertyTextbox.Focus()
    End Sub


    Public ReadOnly Property Value As Object Implements IVaultControlExtension.Value
        Get
            ' Text with content is trimmed before conversion; null, empty or whitespace-only text,
            ' or a missing view model, is converted as String.Empty under the same rule.
            If ViewModel IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(ViewModel.Text) Then
                Return StringService.TextToDataType(ViewModel.Text?.Trim(), DataType)
            End If
            Return StringService.TextToDataType(String.Empty, DataType)
        End Get
    End Property

    Public Sub CommitValue() Implements IVaultControlExtension.CommitValue

    End Sub


#End Region

#Region "Constructor"

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ViewModel = New PropertyTextboxViewModel()
        Me.DataContext = ViewModel
        ' Add any initialization after the InitializeComponent() call.
    End Sub

#End Region

End Class
End Namespace
