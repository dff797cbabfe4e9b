' One tab of a data card tab control. It carries a display name and optional icon bytes on top of
' the tab base.
Namespace Models

    Public Class DataCardTabControlTab
        Inherits Models.DataCardTabBase

#Region "Properties"

        Public Property Icon As Byte()

#End Region

#Region "Constructors"

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Passes the type key "TabControlTab" to the base class before it sets the display name.
        ''' </summary>
        Public Sub New(displayName As String)

            MyBase.New("TabControlTab")

            Me.DisplayName = displayName

        End Sub

#End Region

    End Class

End Namespace
