Imports System.ComponentModel
Imports System.Windows
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Vault.Views.Controls
Imports Zalnomex.Extension.iTools.Models

Namespace ViewModels
    ''' <summary>
    ''' One field of a data card: its configuration and the property control that shows and edits
    ''' the entity's value of that vault property.
    ''' </summary>
    Public Class DataCardPropertyViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' The field's configuration (a DataCardPropertyBase subclass).
        ''' </summary>
        Public Property DataCardProperty As Object

        ''' <summary>
        ''' The property control (PropertyTextbox, PropertyCombobox, PropertyCheckbox,
        ''' PropertyDatepicker or PropertyImage); Nothing for a field that shows no vault property.
        ''' </summary>
        Public Property Control As Object

        ''' <summary>
        ''' The control is named after the property's display name, which is how the card's save
        ''' finds the definition again. The value shown is taken from the given property values.
        ''' </summary>
        Public Sub New(entity As IEntity, entityProperties As IEnumerable(Of PropInst), propertyDefinitionInformations As IEnumerable(Of PropDefInfo), dataCardProperty As Object)
            Me.DataCardProperty = dataCardProperty

            Dim vaultProperty = TryCast(dataCardProperty, DataCardPropertyVaultBase)
            If vaultProperty Is Nothing OrElse vaultProperty.PropertyDefinition Is Nothing Then Return

            Dim propertyDefinition = vaultProperty.PropertyDefinition
            Dim propertyName = propertyDefinition.DispName
            Dim propertyInstance = entityProperties?.FirstOrDefault(Function(x) x.PropDefId = propertyDefinition.Id)
            Dim rule = vaultProperty.InputValidationRule

            Select Case True
                Case TypeOf vaultProperty Is DataCardPropertyVaultTextBox
                    Dim textbox As New PropertyTextbox
                    textbox.Initialize(entity, propertyName, rule, propertyInstance)
                    If CType(vaultProperty, DataCardPropertyVaultTextBox).MultiRow Then
                        textbox.TextWrapping = TextWrapping.Wrap
                        textbox.AcceptsReturn = True
                    End If
                    Control = textbox

                Case TypeOf vaultProperty Is DataCardPropertyVaultComboBox
                    ' The control reads the list values of the property from the vault.
                    Dim combobox As New PropertyCombobox
                    combobox.Initialize(entity, propertyName, rule, propertyInstance)
                    Control = combobox

                Case TypeOf vaultProperty Is DataCardPropertyVaultCheckBox
                    Dim checkbox As New PropertyCheckbox
                    checkbox.Initialize(entity, propertyName, rule, propertyInstance)
                    Control = checkbox

                Case TypeOf vaultProperty Is DataCardPropertyVaultDatePicker
                    Dim datepicker As New PropertyDatepicker
                    datepicker.Initialize(entity, propertyName, propertyInstance)
                    Control = datepicker

                Case TypeOf vaultProperty Is DataCardPropertyVaultImage
                    Dim image As New PropertyImage With {
                        .Width = CType(vaultProperty, DataCardPropertyVaultImage).Width,
                        .Height = CType(vaultProperty, DataCardPropertyVaultImage).Height}
                    image.Initialize(entity, propertyName, rule, propertyInstance)
                    Control = image
            End Select
        End Sub

    End Class
End Namespace
