' Wraps a Content Center tree node or family with a display name and builds its children only when
' they are first read. When the Tag is a ContentTreeViewNode, reading SubItems creates one child
' item for each child node and then one for each family. Each child loads its own children on
' demand, so the tree is walked one level at a time.
Imports System.Collections.Generic
Imports Autodesk.Connectivity.WebServices

Namespace Models

    Public Class ContentCenterItem
        Private Property _subItems() As List(Of ContentCenterItem)

        Public Property SubItems() As List(Of ContentCenterItem)
            Get
                ' The list is built once and cached. A family or any other Tag caches an empty
                ' list.
                If _subItems Is Nothing Then
                    _subItems = New List(Of ContentCenterItem)()

                    System.Windows.Input.Mouse.OverrideCursor = System.Windows.Input.Cursors.Wait
                    If TypeOf Tag Is Global.Inventor.ContentTreeViewNode Then
                        For Each node As Global.Inventor.ContentTreeViewNode In DirectCast(Tag, Global.Inventor.ContentTreeViewNode).ChildNodes
                            Dim item = New ContentCenterItem(node, node.DisplayName)
                            _subItems.Add(item)
                        Next
                        For Each fam As Global.Inventor.ContentFamily In DirectCast(Tag, Global.Inventor.ContentTreeViewNode).Families
                            Dim item1 = New ContentCenterItem(fam, fam.DisplayName)
                            _subItems.Add(item1)
                        Next

                    End If
                End If
                System.Windows.Input.Mouse.OverrideCursor = Nothing

                Return _subItems
            End Get
            Set
                ' Assigning Nothing makes the next read rebuild the children from Tag.
                _subItems = value
            End Set
        End Property

        Public Property Name() As String

        Public Property Tag() As Object

        Public Property Icon() As System.Windows.Media.Imaging.BitmapImage

        Public Sub New(itemTag As Object, groupName As String)
            Tag = itemTag
            Name = groupName
        End Sub
    End Class
End Namespace
