Imports System.IO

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

    End Class
End Namespace
