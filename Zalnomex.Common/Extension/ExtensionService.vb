Imports System.IO
Imports Newtonsoft.Json

Namespace Global.Zalnomex.Extension.Services
    ''' <summary>
    ''' Facts about the installed extension.
    ''' </summary>
    Public Class ExtensionService

        ''' <summary>
        ''' Install folder of the explorer add-in: the folder the extension assemblies (this one
        ''' among them) are loaded from.
        ''' </summary>
        Public Shared ReadOnly Property VaultExplorerInstallPath As String
            Get
                Return Path.GetDirectoryName(GetType(ExtensionService).Assembly.Location)
            End Get
        End Property

        ''' <summary>
        ''' The extension's settings, read from Zalnomex.Extension.Configuration.json in the install
        ''' folder when it exists.
        ''' </summary>
        Public Property Configuration As ExtensionConfiguration = ExtensionConfiguration.Read(Path.Combine(VaultExplorerInstallPath, "Zalnomex.Extension.Configuration.json"))

    End Class

    Public Class ExtensionConfiguration
        ''' <summary>
        ''' The custom object types that get the extension's commands: key (part of the command ids)
        ''' and custom object definition name.
        ''' </summary>
        Public Property CustomObjects As New Dictionary(Of String, String)

        Public Shared Function Read(fileFullName As String) As ExtensionConfiguration
            If Not File.Exists(fileFullName) Then Return New ExtensionConfiguration()
            Return JsonConvert.DeserializeObject(Of ExtensionConfiguration)(File.ReadAllText(fileFullName))
        End Function
    End Class
End Namespace
