' Keeps property list bindings, which map one source property value to a set of allowed target
' values, as JSON in a single Vault option. LoadSavedListBindings reads that option and
' SaveListBindings overwrites it with the whole collection. BindControls links property comboboxes
' in sequence, so picking a value in one refills the next from the matching binding. The shared
' VaultService instance is used for both storage and property-definition lookups.
Imports System.Collections.ObjectModel
Imports System.Web.Services.Configuration
Imports Autodesk.Connectivity.WebServices
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.ViewModels
Imports Zalnomex.Common.Vault.Views.Controls
Imports Newtonsoft.Json
Imports Zalnomex.Common.Extension.VisualBasic
Imports Zalnomex.Common.Models

Namespace Services
Public Class ListBindingService : Inherits ConfigurationService

#Region " Properties "
    ''' <summary>
    ''' Name of the Vault option that holds the serialized bindings.
    ''' </summary>
    Public Shared ListBindingsConfigurationStorageName As String = "Zalnomex.PropertyListBindings"

    Private Shared VaultService As VaultService = VaultService.Instance
#End Region

#Region " Methods "
    Public Shared Function LoadSavedListBindings() As ObservableCollection(Of ListBindingItem)
        Dim listBindingsString As String
        Dim listBindings As ObservableCollection(Of ListBindingItem)

        listBindingsString = VaultService.Connection.WebServiceManager.KnowledgeVaultService.GetVaultOption(ListBindingsConfigurationStorageName)

        ' A missing or blank option yields an empty collection, so callers can add bindings and
        ' save without a null check.
        If listBindingsString Is Nothing OrElse String.IsNullOrWhiteSpace(listBindingsString) Then
            listBindings = New ObservableCollection(Of ListBindingItem)
        Else
            listBindings = DeserializeJsonString(Of ObservableCollection(Of ListBindingItem))(listBindingsString)
        End If

        Return listBindings
    End Function

    Public Shared Sub SaveListBindings(listBindings As ObservableCollection(Of ListBindingItem))
        ' Replaces the stored JSON with the full collection, so any binding not passed in is lost.
        VaultService.Connection.WebServiceManager.KnowledgeVaultService.SetVaultOption(ListBindingsConfigurationStorageName, JsonConvert.SerializeObject(listBindings))
    End Sub

    ''' <summary>
    ''' Controls are chained pairwise: for A, B, C, a selection in A refills B and a selection in B
    ''' refills C, and A itself gets no handler.
    ''' </summary>
    Public Shared Sub BindControls(controls As IEnumerable(Of PropertyCombobox), sortList As Boolean, listBindings As ObservableCollection(Of ListBindingItem))
        Dim parentControl As PropertyCombobox = Nothing
        For Each control As PropertyCombobox In controls
            If parentControl IsNot Nothing Then
                ' The lambda captures this iteration's control, so each handler refills the
                ' control that follows its parent.
                AddHandler parentControl.ViewModel.PropertyChanged,
            Sub(propertyComboboxViewModel As PropertyComboboxViewModel, e As System.ComponentModel.PropertyChangedEventArgs)
                ' A cleared selection leaves the child list as it is.
                If propertyComboboxViewModel.SelectedItem Is Nothing Then Exit Sub

                Select Case e.PropertyName
                    Case NameOf(propertyComboboxViewModel.SelectedItem)
                        ' The parent's property definition is found by display name among the
                        ' definitions for its entity class; First throws if no definition has that
                        ' name.
                        Dim parentProperty As Autodesk.Connectivity.WebServices.PropDef = VaultService(propertyComboboxViewModel.ParentCombobox.Entity.EntityClass.ServerId).First(Function(x) x.DispName = propertyComboboxViewModel.ParentCombobox.PropertyName)
                        ' A binding matches only when both its source value and its source
                        ' property id agree, so equal values on different properties do not
                        ' collide.
                        Dim listBindingItem As ListBindingItem = listBindings.FirstOrDefault(Function(x) x.SourceValue.PropertyValue.Equals(propertyComboboxViewModel.SelectedItem.Value) AndAlso x.SourceValue.PropertyDefinitionId = parentProperty.Id)

                        If listBindingItem IsNot Nothing Then
                            control.ViewModel.Items.Clear()

                            If sortList Then
                                ' Each target value is used as both the id and the display text of
                                ' its item.
                                listBindingItem.TargetValues.OrderBy(Function(x) x.PropertyValue).ToList.ForEach(Sub(x) control.ViewModel.Items.Add(New ComboboxItem(x.PropertyValue, x.PropertyValue, Nothing)))
                            Else
                                listBindingItem.TargetValues.ToList.ForEach(Sub(x) control.ViewModel.Items.Add(New ComboboxItem(x.PropertyValue, x.PropertyValue, Nothing)))
                            End If

                            ' Preselects the target marked as default, or leaves the selection
                            ' empty when none is marked.
                            control.ViewModel.SelectedItemId = listBindingItem.TargetValues.FirstOrDefault(Function(x) x.IsDefault)?.PropertyValue
                        Else
                            ' With no matching binding, the child is reloaded in place of a
                            ' filtered list.
                            control.Reload()
                        End If
                End Select
            End Sub
            End If

            ' This control becomes the parent of the next one in the sequence.
            parentControl = control
        Next
    End Sub
#End Region

End Class
End Namespace
