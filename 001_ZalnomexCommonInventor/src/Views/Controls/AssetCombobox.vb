' Wraps an asset picker around its view model, which the constructor creates and binds as
' DataContext and which Initialize fills from an Inventor assets enumerator.
Imports System.Windows.Controls
Imports Zalnomex.Common.Inventor.ViewModels
Imports Inventor

Namespace Views.Controls

    Public Class AssetCombobox

        Public Property ViewModel As AssetComboboxViewModel

        Public Sub New()
            InitializeComponent()
            ViewModel = New AssetComboboxViewModel
            DataContext = ViewModel
        End Sub

        Public Sub Initialize(assets As AssetsEnumerator)
            ViewModel.Initialize(assets)
        End Sub

    End Class

End Namespace
