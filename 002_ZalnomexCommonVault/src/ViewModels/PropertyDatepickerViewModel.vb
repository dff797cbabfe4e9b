' Holds the selected date and enabled flag for a date picker bound to a Vault entity property.
' Initialize fills SelectedDate from the supplied PropInst, or from VaultService when none is
' passed, but only when an entity is given.
Imports System.ComponentModel
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
Public Class PropertyDatepickerViewModel
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Property SelectedDate As Date?
    Public Property IsEnabled As Boolean = True


#Region "Initialize"

    Public Sub Initialize(ByVal vaultPropertyDatepicker As PropertyDatepicker, ByVal ent As IEntity, ByVal propertyName As String, ByVal propinst As PropInst)
        If ent IsNot Nothing Then
            If propinst Is Nothing Then
                propinst = VaultService.Instance.GetPropertyValue(ent, propertyName)
            End If

            ' A missing entity or value leaves SelectedDate at whatever it held before rather than
            ' clearing it. DirectCast needs the value to already be a boxed Date.
            If propinst IsNot Nothing AndAlso propinst.Val IsNot Nothing Then
                Me.SelectedDate = DirectCast(propinst.Val, Date?)
            End If
        End If
    End Sub

#End Region

End Class
End Namespace
