' Quick-new menu item for files. It adds a template file and a property definition for the part
' number.
Imports Autodesk.Connectivity.WebServices

Namespace Models
Public Class QuickNewFile
    Inherits QuickNewBase

    ''' <summary>
    ''' This parameterless form does not pass the fixed QuickNewFile name that the other constructor
    ''' supplies.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(displayName As String)
        MyBase.New("QuickNewFile", displayName)
    End Sub

    Public Property Template As Autodesk.Connectivity.WebServices.File

    Public Property PartNumberPropertyDefinition As PropDef
    
End Class
End Namespace
