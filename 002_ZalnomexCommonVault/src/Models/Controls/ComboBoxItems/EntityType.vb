' Describes one Vault entity type as an item in a combo box.
Namespace Models.Controls.ComboBoxItems
    Public Class EntityType
        Public Id As String
        Public InternalId As String
        Public Name As String

        Private _displayName As String
        Public Property DisplayName() As String
            Get
                ' Works the label out from Id only while no non-blank label is stored, then caches
                ' it. For example, Id "FLDR" gives "Folder". "CUSTENT" and unknown ids fall back
                ' to Name, so if Name is Nothing the label stays empty and is worked out again on
                ' the next read.
                If String.IsNullOrWhiteSpace(_displayName) Then
                    Select Case Id
                        Case "CO"
                            _displayName = "Change Order"
                        Case "CUSTENT"
                            _displayName = Name
                        Case "FILE"
                            _displayName = "File"
                        Case "FLDR"
                            _displayName = "Folder"
                        Case "ITEM"
                            _displayName = "Item"
                        Case Else
                            _displayName = Name
                    End Select
                End If
                Return _displayName
            End Get
            Set(value As String)
                _displayName = value
            End Set
        End Property

        Public Sub New()
        End Sub

        Public Sub New(type As String)
            Id = type
        End Sub

        Public Sub New(id As String, name As String, internalId As String)
            Me.Id = id
            Me.Name = name
            Me.InternalId = internalId
        End Sub
    End Class
End Namespace
