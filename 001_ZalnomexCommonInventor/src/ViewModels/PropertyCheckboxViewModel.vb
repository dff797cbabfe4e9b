' Holds a checkbox state bound to one named property in an Inventor property set. Initialize must
' run first: it records the set, name and validation rule, then reads the stored value into
' IsChecked, creating the property with a False value when it cannot be read.
Imports System.ComponentModel
Imports Inventor
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Inventor.Services
Imports Zalnomex.Common.Inventor.Views.Controls

Namespace ViewModels
    Public Class PropertyCheckboxViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property PropertySet As PropertySet

        Public Property PropertyName As String

        Public Property DataType As InputValidationRule

        Public Property IsChecked As Boolean


        Public Sub Initialize(inventorPropertyCheckbox As PropertyCheckbox,
                              propertySet As PropertySet,
                              propertyName As String,
                              inputValidationRule As InputValidationRule)
            Me.PropertySet = propertySet
            Me.PropertyName = propertyName
            Me.DataType = inputValidationRule

            Try
                ' A null value counts as unchecked; a non-null value goes through CBool, so a
                ' stored number 0 gives False and any other number gives True.
                If propertySet(propertyName).Value IsNot Nothing Then
                    Me.IsChecked = CBool(propertySet(propertyName).Value)
                Else
                    Me.IsChecked = False
                End If

            Catch ex As Exception
                ' Reached when the lookup or the CBool conversion throws; the property is then
                ' added with False so the checkbox and the stored value agree.
                Try
                    Me.IsChecked = False
                    InventorService.Instance.AddNewCustomProperty(propertySet, propertyName, inputValidationRule, False)
                Catch ex1 As Exception
                    ' Any failure while adding surfaces as one exception that names the property.
                    Throw New Exception($"Failed add custom property: {propertyName}")
                End Try
            End Try

        End Sub

    End Class

End Namespace
