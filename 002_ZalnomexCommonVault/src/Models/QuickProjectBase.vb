' Abstract quick-project configuration with a flag for editing root folder properties and an icon
' stored as bytes. The icon is serialised through ByteArrayJsonConverter and falls back to a
' built-in image.
Imports Newtonsoft.Json
Imports Zalnomex.Common.Configuration
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Utils.ExtensionMethods
Imports Zalnomex.Common.Resources.Icons

Namespace Models
Public MustInherit Class QuickProjectBase
    Inherits ConfigurationBase

    Public Sub New()
    End Sub

    Public Sub New(name As String, displayName As String)
        MyBase.New(name)
        Me.DisplayName = displayName
    End Sub

    Public Property EditPropertiesOnRootFolder As Boolean

    <JsonConverter(GetType(ByteArrayJsonConverter))>
    Private Property _icon As Byte()

    Public Property Icon As Byte()
        Get
            ' Falls back to Fenlatra_C_16x16 converted to bytes, so setting the icon to Nothing
            ' restores that default on the next read.
            If _icon Is Nothing Then
                _icon = Fenlatra_C_16x16.ToByteArray()
            End If
            Return _icon
        End Get
        Set(value As Byte())
            ' Arrays compare by reference here, so a new array with identical bytes still replaces
            ' the value and raises a notification.
            If Object.Equals(Icon, value) Then Return
            _icon = value
            OnPropertyChanged()
        End Set
    End Property
    
End Class
End Namespace
