' Describes a quick project's root folder by name and numeric id, with property values keyed by
' Vault property definition in a dictionary that starts empty.
Imports System.Collections.Generic
Imports Connectivity = Autodesk.Connectivity.WebServices

Namespace Models
Public Class QuickProjectRootFolder

    Public Property Name As String

    Public Property Id As Long

    Public Property Properties As Dictionary(Of Connectivity.PropDef, Object) = New Dictionary(Of Connectivity.PropDef, Object)

#Region "Constructors"
    Public Sub New()
    End Sub

    Public Sub New(name As String)
        Me.Name = name
    End Sub
#End Region
End Class
End Namespace
