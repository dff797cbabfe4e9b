' A Vault property control that shows an image. It binds a PropertyImageViewModel as its
' DataContext and exposes that view model's Image as the extension's Value. Initialize records the
' entity, property name and validation rule, then forwards them, with the control itself, to the
' view model.
Imports System.Windows.Controls
Imports Autodesk.Connectivity.Explorer.Extensibility
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Currency
Imports Autodesk.DataManagement.Client.Framework.Vault.Services
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Vault.Interfaces
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Public Class PropertyImage
    Implements IVaultControlExtension2

    Public Property DataType As InputValidationRule
    Public Property PropertyName As String Implements IVaultControlExtension2.PropertyName
    Public Property Entity As IEntity Implements IVaultControlExtension2.Entity
    Public Property ViewModel As PropertyImageViewModel

    Public ReadOnly Property Value As Object Implements IVaultControlExtension2.Value
        Get
            ' Read live from the view model, so Value is whatever Image the view model holds at
            ' that moment.
            Return Me.ViewModel.Image
        End Get
    End Property

    Public Sub New()

        ' Dieser Aufruf ist erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.ViewModel = New PropertyImageViewModel()
        Me.DataContext = Me.ViewModel
    End Sub

    Public Sub Initialize(ent As IEntity, propertyName As String, Optional inputValidationRule As InputValidationRule = InputValidationRule.EmptyAllowed, Optional propinst As PropInst = Nothing)
        Me.PropertyName = propertyName
        Me.DataType = inputValidationRule
        Me.Entity = ent
        Me.ViewModel.Initialize(Me, ent, propertyName, inputValidationRule, propinst)
    End Sub

    ''' <summary>
    ''' The body is empty, so calling this stores nothing; Value alone carries the image out.
    ''' </summary>
    Public Sub CommitValue() Implements IVaultControlExtension2.CommitValue
    End Sub
End Class
End Namespace
