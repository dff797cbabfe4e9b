' Binds the folder-selection view to its view model and exposes an Initialize method that forwards
' every setting, plus the control itself, to that view model.
Imports Zalnomex.Common.Vault.ViewModels

Namespace Views.Controls
Public Class SelectFolderControl

    Public Property ViewModel() As SelectFolderControlViewModel

    Public Sub New()

        Me.InitializeComponent()

        Me.ViewModel = New SelectFolderControlViewModel()
        Me.DataContext = Me.ViewModel

    End Sub

    ''' <summary>
    ''' The view model is constructed without arguments, so these settings reach it only through
    ''' this call.
    ''' </summary>
    Public Sub Initialize(ByVal folderShortCutsXml As String, ByVal startFolderPaths As IEnumerable(Of String), ByVal autoExpandSelectSubFolder As Boolean, ByVal restorePreviousFolderSelections As Boolean, ByVal createNewFoolderVisible As Boolean, ByVal autoExpandSelectSubFolderOnShortcutSelection As Boolean, ByVal enableOneUpFolder As Boolean)
        Me.ViewModel.Initialize(Me, folderShortCutsXml, startFolderPaths, autoExpandSelectSubFolder, restorePreviousFolderSelections, createNewFoolderVisible, autoExpandSelectSubFolderOnShortcutSelection, enableOneUpFolder)
    End Sub

End Class
End Namespace
