Imports System.ComponentModel
Imports Inventor
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Inventor.Services
Imports Zalnomex.Common.Inventor.Views.Controls

Namespace ViewModels
    ''' <summary>
    ''' Holds the Inventor property a PropertyTextbox edits; Value is the text shown.
    ''' </summary>
    Public Class PropertyTextboxViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property PropertySet As PropertySet

        Public Property PropertyName As String

        Public Property DataType As InputValidationRule

        Public Property Value As String

        ''' <summary>
        ''' Reads the property's value; a property the set lacks is created with the default of its
        ''' validation rule, as the checkbox does.
        ''' </summary>
        Public Sub Initialize(propertyTextbox As PropertyTextbox,
                              propertySet As PropertySet,
                              propertyName As String,
                              inputValidationRule As InputValidationRule)
            Me.PropertySet = propertySet
            Me.PropertyName = propertyName
            Me.DataType = inputValidationRule

            Try
                Me.Value = If(propertySet(propertyName).Value Is Nothing, String.Empty, propertySet(propertyName).Value.ToString)
            Catch ex As Exception
                Try
                    Me.Value = String.Empty
                    InventorService.Instance.AddNewCustomProperty(propertySet, propertyName, inputValidationRule, False)
                Catch ex1 As Exception
                    Throw New Exception($"Failed add custom property: {propertyName}")
                End Try
            End Try
        End Sub

    End Class
End Namespace
