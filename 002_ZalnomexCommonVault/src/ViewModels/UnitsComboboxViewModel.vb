' Supplies a unit-of-measure combo box. Initialize loads the Vault units sorted by name, wrapped
' as Unit items, and selects the Vault default unit. If the given entity has a non-blank value for
' the named property, it then selects the unit whose Name matches that value.
Imports Zalnomex.Common.Utils
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Vault.Views.Controls
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Autodesk.Connectivity.WebServices

Namespace ViewModels
    Public Class UnitsComboboxViewModel
        Implements INotifyPropertyChanged

        Public Property Units As ObservableCollection(Of Unit)
        Public Property SelectedUnit As Unit

        Public Sub New()
            Units = New ObservableCollection(Of Unit)()
        End Sub

        Public Sub Initialize(VaultPropertyCombobox As UnitsCombobox, ent As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity, propertyName As String)
            Dim service = VaultService.Instance

            ' Appends to Units without clearing it, so each further call adds the full list again.
            service.Units.OrderBy(Function(x) x.UnitName).ToList().ForEach(
                Sub(x)
                    Units.Add(New Unit(x))
                End Sub)

            ' First throws if no loaded unit matches the default unit's SysName.
            SelectedUnit = Units.First(Function(x) x.Unit.SysName = service.DefaultUnitOfMeasure.SysName)

            If ent IsNot Nothing Then
                Dim propertyInstance = service.GetPropertyValue(ent, propertyName)
                If propertyInstance IsNot Nothing AndAlso
                   propertyInstance.Val IsNot Nothing AndAlso
                   Not String.IsNullOrWhiteSpace(propertyInstance.Val.ToString()) Then

                    ' Overrides the default. FirstOrDefault leaves SelectedUnit as Nothing when no
                    ' unit name equals the stored value.
                    SelectedUnit = Units.FirstOrDefault(Function(x) x.Name = propertyInstance.Val.ToString())
                End If
            End If
        End Sub

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    End Class
End Namespace
