' Holds the state behind an entity class combo box: six EntityClass entries added in the
' constructor, the chosen entry, a reference to the control and a read-only flag.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels
Public Class EntityClassComboboxViewModel
    Implements INotifyPropertyChanged

    Public Property SelectedEntityClass As EntityClass

    Public Property EntityClasses As New ObservableCollection(Of EntityClass)

    Public Property MainControl As EntityClassCombobox

    ''' <summary>
    ''' Starts True, so the box stays read-only until a caller sets it to False.
    ''' </summary>
    Public Property IsReadOnly As Boolean = True

    Public Sub New()
        ' Entries appear in this order as soon as the object exists; SelectedEntityClass stays
        ' Nothing until something sets it.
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
