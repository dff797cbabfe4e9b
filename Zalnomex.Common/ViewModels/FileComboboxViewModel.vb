Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Media
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils

Namespace ViewModels
    ''' <summary>
    ''' The local files of a FileCombobox and the one picked.
    ''' </summary>
    Public Class FileComboboxViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' The file last picked while history was on, shared by all comboboxes.
        ''' </summary>
        Private Shared _historyFileName As String

        Public Property Files As New ObservableCollection(Of FileComboboxItem)

        Public Property IsSynchWithHistoryEnabled As Boolean

        Private _selectedFile As FileComboboxItem
        Public Property SelectedFile As FileComboboxItem
            Get
                Return _selectedFile
            End Get
            Set(value As FileComboboxItem)
                _selectedFile = value
                If IsSynchWithHistoryEnabled AndAlso value IsNot Nothing Then _historyFileName = value.FullName
            End Set
        End Property

        ''' <summary>
        ''' The full name of the picked file; setting a name that is not offered picks nothing.
        ''' </summary>
        Public Property SelectedFileName As String
            Get
                Return SelectedFile?.FullName
            End Get
            Set(value As String)
                SelectedFile = Files.FirstOrDefault(Function(x) String.Equals(x.FullName, value, StringComparison.OrdinalIgnoreCase))
            End Set
        End Property

        ''' <summary>
        ''' Offers the files; with history on, the file picked last is picked again if it is among them.
        ''' </summary>
        Public Sub AddFiles(fileFullNames As IEnumerable(Of String))
            For Each fileFullName In fileFullNames
                Files.Add(New FileComboboxItem(fileFullName))
            Next
            If IsSynchWithHistoryEnabled AndAlso _historyFileName IsNot Nothing Then SelectedFileName = _historyFileName
        End Sub
    End Class

    ''' <summary>
    ''' A file offered by a FileCombobox.
    ''' </summary>
    Public Class FileComboboxItem
        Public Sub New(fullName As String)
            Me.FullName = fullName
        End Sub

        Public ReadOnly Property FullName As String

        Public ReadOnly Property Name As String
            Get
                Return Path.GetFileName(FullName)
            End Get
        End Property

        Public ReadOnly Property Icon As ImageSource
            Get
                Return ImageService.GetIconForExtension(Path.GetExtension(FullName), ShellIconSize.SmallIcon)?.ToBitmap().ToBitmapImage()
            End Get
        End Property
    End Class
End Namespace
