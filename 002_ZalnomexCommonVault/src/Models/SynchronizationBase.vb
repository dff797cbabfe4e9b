' Abstract base for synchronization configurations: it holds pre, post and shutdown script files
' from Vault, a message for the user, run flags and an icon. The full-name properties derive Vault
' paths from the script files and are left out of JSON, so only the file objects are serialized.
' The icon falls back to a built-in 16x16 image converted to bytes.
Imports System.Drawing
Imports Newtonsoft.Json
Imports Zalnomex.Common.Resources
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Utils
Imports Connectivity = Autodesk.Connectivity.WebServices

Namespace Models
Public MustInherit Class SynchronizationBase
    Inherits Common.Models.ConfigurationBase

    ''' <summary>
    ''' A String initialized from the integer 1, which VB converts to the text "1".
    ''' </summary>
    Public Property SynchronizationId As String = 1

    Public Property SynchronizeAlways As Boolean

    Public Property PreScript As Connectivity.File

    Public Property PostScript As Connectivity.File

    Public Property ShutdownScript As Connectivity.File

    <JsonIgnore()>
    Public ReadOnly Property PreScriptFullName As String
        Get
            ' Yields Nothing when no pre-script is set, because the null-conditional stops before
            ' the conversions.
            Return PreScript?.ToFileIteration.ToVaultFullName
        End Get
    End Property

    <JsonIgnore()>
    Public ReadOnly Property PostScriptFullName As String
        Get
            Return PostScript?.ToFileIteration.ToVaultFullName
        End Get
    End Property

    <JsonIgnore()>
    Public ReadOnly Property ShutdownScriptFullName As String
        Get
            Return ShutdownScript?.ToFileIteration.ToVaultFullName
        End Get
    End Property

    Public Property MessageForUser As String

    Public Property RunForAllWindowsUsers As Boolean

    Private Property _icon As Byte()

    Public Property Icon As Byte()
        Get
            ' Filled on first read, so a stored Nothing reads back as the default icon bytes.
            If _icon Is Nothing Then
                _icon = Icons.Fenlatra_C_16x16.ToByteArray
            End If
            Return _icon
        End Get
        Set
            ' Equals on arrays compares references, so a new array with the same bytes still
            ' counts as a change and raises PropertyChanged.
            If Equals(Icon, value) Then
                Exit Property
            End If
            _icon = value
            OnPropertyChanged(NameOf(Icon))
        End Set
    End Property

#Region "Constructors"
    Public Sub New()
    End Sub

    Public Sub New(name As String, displayName As String)
        MyBase.New(name)
        Me.DisplayName = displayName
    End Sub
#End Region

End Class
End Namespace
