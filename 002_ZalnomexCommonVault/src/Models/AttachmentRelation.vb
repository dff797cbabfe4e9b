' Pairs a parent vault entity with the file iterations attached to it. The attachment list starts
' empty and is filled in place.
Imports System.ComponentModel
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities

Namespace Models
Public Class AttachmentRelation
    Implements INotifyPropertyChanged

    Public Property Parent As IEntity

    Public Property Attachments As New List(Of FileIteration)

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
End Class
End Namespace
