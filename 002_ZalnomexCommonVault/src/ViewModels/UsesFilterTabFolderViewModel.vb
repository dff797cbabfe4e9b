' Folder tab view model that reuses the file tab's behaviour but exposes its configuration as
' UsesFilterFolder, which supplies recursion depth and link settings.
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services.VaultExplorer

Namespace ViewModels

Public Class UsesFilterTabFolderViewModel
    Inherits UsesFilterTabFileViewModel

#Region "Properties"

    Public Shadows Property Configuration As UsesFilterFolder

#End Region 'Properties

#Region "Constructors"

    Public Sub New(mainControl As System.Windows.Controls.Control, configuration As UsesFilterFolder)
        MyBase.New(mainControl, configuration)

        ' Shadows hides the base Configuration, so this assignment fills the typed property; the
        ' base constructor gets the same object.
        Me.Configuration = configuration
    End Sub

#End Region 'Constructors

End Class

End Namespace
