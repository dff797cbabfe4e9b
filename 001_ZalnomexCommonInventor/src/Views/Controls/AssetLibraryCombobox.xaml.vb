' Lists asset libraries through its own view model and re-raises the inner combobox's
' SelectionChanged, so outside code can react to a library choice without reaching the inner
' element.
Imports System.Windows.Controls
Imports Zalnomex.Common.Inventor.ViewModels

Namespace Views.Controls

    Public Class AssetLibraryCombobox

        Public ViewModel As AssetLibraryComboboxViewModel

        Public Event SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs)

        Public Sub New()
            InitializeComponent()
            ViewModel = New AssetLibraryComboboxViewModel
            DataContext = ViewModel
            ' Sender and arguments pass through unchanged, so handlers see the inner combobox as
            ' sender, not this control.
            AddHandler AssetLibrariesCombobox.SelectionChanged, Sub(sender As Object, e As SelectionChangedEventArgs)
                                                                    RaiseEvent SelectionChanged(sender, e)
                                                                End Sub
        End Sub

        Public Sub Initialize(assetLibraries As IEnumerable(Of Global.Inventor.AssetLibrary))
            ViewModel.Initialize(Me, assetLibraries)
        End Sub

    End Class

End Namespace
