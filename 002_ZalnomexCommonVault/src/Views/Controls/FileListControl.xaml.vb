' List of work-folder files backed by a view model. Initialize must be called after construction:
' it sets up the view model, enables opening a file by double-click, and in admin mode also
' enables dropping files onto the list. Each dropped path becomes a WorkfolderEntity, while a
' dropped .txt file is read as a list of paths, one per line. Selection in the list is copied to
' the view model.
Imports System.Windows.Controls
Imports System.Windows
Imports System.IO
Imports System.Windows.Input
Imports Zalnomex.Common.Services

Namespace Views.Controls
    ''' <summary>
    ''' Interaction logic for FileListControl.xaml
    ''' </summary>
    Partial Public Class FileListControl
        Inherits UserControl
        Public Property ViewModel As ViewModels.FileListControlViewModel
        Public Sub New()
            InitializeComponent()
            ViewModel = New ViewModels.FileListControlViewModel
            DataContext = ViewModel
        End Sub

        Public Sub Initialize(adminMode As Boolean)
            ViewModel.Initialize(adminMode)
            AddHandler FileList.MouseDoubleClick, AddressOf FileListMouseDoubleClick
            ' Drop handlers and AllowDrop are set only in admin mode; otherwise the list accepts
            ' no drops.
            If adminMode = True Then
                AddHandler FileList.QueryContinueDrag, AddressOf FileListQueryContinueDrag
                AddHandler FileList.DragEnter, AddressOf FileListDragEnter
                AddHandler FileList.Drop, AddressOf FileListDrop
                Me.AllowDrop = True
                FileList.AllowDrop = True
            End If
        End Sub

        Private Sub FileListDrop(sender As Object, e As DragEventArgs)


            If e.Data.GetDataPresent(DataFormats.FileDrop, True) Then
                Dim s() As String = CType(e.Data.GetData(DataFormats.FileDrop), String())
                For i As Integer = 0 To UBound(s)
                    Dim fullname As String = s(i)
                    ' The extension check ignores case, so for example NAMES.TXT is treated as a
                    ' list file. Each of its lines is read as UTF-8 and added as its own entry,
                    ' including blank lines.
                    If fullname.ToUpper.EndsWith(".txt".ToUpper) Then
                        Dim contentstrarr As List(Of String) = File.ReadAllLines(fullname, System.Text.Encoding.UTF8).ToList
                        For Each line As String In contentstrarr
                            ViewModel.Files.Add(New Models.WorkfolderEntity(line))
                            Zalnomex.Common.Services.ProcessService.DoEvents()
                        Next
                    Else
                        ViewModel.Files.Add(New Models.WorkfolderEntity(s(i)))
                    End If
                    Zalnomex.Common.Services.ProcessService.DoEvents()
                Next
            End If
        End Sub

        Private Sub FileListDragEnter(sender As Object, e As DragEventArgs)
            If (e.Data.GetDataPresent(DataFormats.FileDrop, True) = True) Then
                ' Any file drop is accepted with every effect; other data formats are refused.
                e.Effects = DragDropEffects.All
            Else
                e.Effects = DragDropEffects.None
            End If
        End Sub

        Private Sub FileListQueryContinueDrag(sender As Object, e As QueryContinueDragEventArgs)
            If e.EscapePressed Then
                ' Pressing Escape during a drag started from the list cancels it.
                e.Action = DragAction.Cancel
            End If
        End Sub

        Private Sub FileListMouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
            If Not ViewModel.SelectedFile Is Nothing Then
                ' Opens the path through the shell with its associated program. Nothing happens
                ' when no file is selected.
                Process.Start(ViewModel.SelectedFile.FullName)
            End If
        End Sub

        Private Sub FileList_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
            ' On each change, the view model's selection is replaced with a fresh list of the
            ' selected WorkfolderEntity items.
            ViewModel.SelectedItems = FileList.SelectedItems.Cast(Of Models.WorkfolderEntity)().ToList()
            ' Keeps the view model's SelectedFile visible after a selection change.
            FileList.ScrollIntoView(ViewModel.SelectedFile)
        End Sub

        Private Sub LogListView_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        End Sub
    End Class
End Namespace
