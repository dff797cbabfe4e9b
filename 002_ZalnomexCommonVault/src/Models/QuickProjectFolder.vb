' Holds the settings for creating a project folder: flags for breaking creation and for copying
' security and properties, an optional Vault template folder, and a root folder description. The
' one-argument constructor fixes the base name to "QuickProjectFolder".
Imports Connectivity = Autodesk.Connectivity.WebServices

Namespace Models
Public Class QuickProjectFolder
    Inherits QuickProjectBase

    Public Property BreakCreation As Boolean
    Public Property CopySecurityConfiguration As Boolean = False
    Public Property CopProperties As Boolean = False
    Public Property TemplateFolder As Connectivity.Folder

    ''' <summary>
    ''' Created with the instance, so RootFolder is only Nothing if a caller assigns it.
    ''' </summary>
    Public Property RootFolder As QuickProjectRootFolder = New QuickProjectRootFolder

#Region "Constructors"
    Public Sub New()
    End Sub

    Public Sub New(displayName As String)
        MyBase.New("QuickProjectFolder", displayName)
    End Sub

    Public Sub New(name As String, displayName As String)
        MyBase.New(name, displayName)
    End Sub
#End Region
End Class
End Namespace
