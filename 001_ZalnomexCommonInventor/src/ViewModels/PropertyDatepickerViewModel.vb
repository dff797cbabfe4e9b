Imports System.ComponentModel
Imports Inventor
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Inventor.Services
Imports Zalnomex.Common.Inventor.Views.Controls

Namespace ViewModels
    ''' <summary>
    ''' Holds the Inventor date property a PropertyDatepicker edits.
    ''' </summary>
    Public Class PropertyDatepickerViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property PropertySet As PropertySet

        Public Property PropertyName As String

        ''' <summary>
        ''' Nothing both when the property holds no value and when it has just been created, so the
        ''' picker then shows no date.
        ''' </summary>
        Public Property SelectedDate As Date?

        ''' <summary>
        ''' Reads the date; a property the set lacks is created as a date property.
        ''' </summary>
        Public Sub Initialize(propertyDatepicker As PropertyDatepicker,
                              propertySet As PropertySet,
                              propertyName As String)
            Me.PropertySet = propertySet
            Me.PropertyName = propertyName

            Try
                ' Indexing the set by a name it lacks throws and sends control to the Catch, which
                ' creates the property; a value that CDate cannot convert to a date also lands in
                ' that Catch.
                Dim value = propertySet(propertyName).Value
                Me.SelectedDate = If(value Is Nothing, Nothing, CType(CDate(value), Date?))
            Catch ex As Exception
                Try
                    Me.SelectedDate = Nothing
                    InventorService.Instance.AddNewCustomProperty(propertySet, propertyName, InputValidationRule.Date, False)
                Catch ex1 As Exception
                    ' The inner exception is not passed on, so the caller gets only this message
                    ' with the property name and not the reason the add failed.
                    Throw New Exception($"Failed add custom property: {propertyName}")
                End Try
            End Try
        End Sub

    End Class
End Namespace
