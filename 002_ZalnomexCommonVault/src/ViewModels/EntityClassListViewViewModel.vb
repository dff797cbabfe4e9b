' Holds the state behind an entity class list view: a collection of EntityClass entries, the
' chosen entry and a flag for showing a class ID check box. The collection starts empty and is
' filled only when LoadClasses is called.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels
Public Class EntityClassListViewViewModel
    Implements INotifyPropertyChanged

    Public Property SelectedEntityClass As EntityClass
    Public Property EntityClasses As New ObservableCollection(Of EntityClass)
    Public Property ClassIdCheckboxVisible As Boolean = True


    ''' <summary>
    ''' Each call appends the same six entries again, so calling it twice yields duplicates.
    ''' </summary>
    Public Sub LoadClasses()
        EntityClasses.Add(New EntityClass("CO"))
        EntityClasses.Add(New EntityClass("CUSTENT"))
        EntityClasses.Add(New EntityClass("FILE"))
        EntityClasses.Add(New EntityClass("FLDR"))
        EntityClasses.Add(New EntityClass("ITEM"))
        EntityClasses.Add(New EntityClass("LINK"))
    End Sub

#Region "INotifyPropertyChanged Implementation"

    ''' <summary>
    ''' Event used to update binding in the UI.
    ''' </summary>
    Public Event PropertyChanged(ByVal sender As Object,
                                 ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

#End Region

#Region "Property Change Helper Methods "
#End Region


End Class
End Namespace
