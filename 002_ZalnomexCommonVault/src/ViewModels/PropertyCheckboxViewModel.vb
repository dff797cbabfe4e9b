' Holds the checked and enabled state for a checkbox bound to a Vault entity property. Initialize
' takes the value from a supplied PropInst, or asks VaultService for the named property when none
' is passed, and converts it to a Boolean.
Imports System.ComponentModel
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
Public Class PropertyCheckboxViewModel
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Property IsChecked As Boolean

    Public Property IsEnabled As Boolean = True

    Public Property VaultService As VaultService = VaultService.Instance

    Public Sub Initialize(ByVal vaultPropertyCheckbox As PropertyCheckbox, ByVal ent As IEntity, ByVal propertyName As String, ByVal inputValidationRule As InputValidationRule, Optional ByVal propInst As PropInst = Nothing)
        If ent IsNot Nothing Then
            If propInst Is Nothing Then
                propInst = VaultService.GetPropertyValue(ent, propertyName)
            End If

            ' A missing entity, a missing property instance and a null value all leave the box
            ' unchecked. Any other value goes through CBool, so text such as "True" converts, but
            ' text that is neither a Boolean word nor a number throws.
            If propInst IsNot Nothing AndAlso propInst.Val IsNot Nothing Then
                IsChecked = CBool(propInst.Val)

            Else
                IsChecked = False
            End If

        Else
            IsChecked = False
        End If
    End Sub

End Class
End Namespace
