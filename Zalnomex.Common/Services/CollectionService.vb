Imports System.Collections.ObjectModel

Namespace Services
    ''' <summary>
    ''' Moves an item one place within its collection; an item at the edge or not in the
    ''' collection stays where it is.
    ''' </summary>
    Public Class CollectionService

        Public Shared Sub MoveUp(Of T)(item As T, collection As ObservableCollection(Of T))
            Dim index = collection.IndexOf(item)
            If index > 0 Then collection.Move(index, index - 1)
        End Sub

        Public Shared Sub MoveDown(Of T)(item As T, collection As ObservableCollection(Of T))
            Dim index = collection.IndexOf(item)
            If index >= 0 AndAlso index < collection.Count - 1 Then collection.Move(index, index + 1)
        End Sub

    End Class
End Namespace
