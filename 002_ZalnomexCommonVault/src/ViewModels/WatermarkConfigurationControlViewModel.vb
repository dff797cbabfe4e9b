' View model for a watermark setup control: it holds a list of watermarkers, the one currently
' selected, fixed lists of font names and font kinds, and commands that add or remove watermarkers
' and pick or clear the selected one's naming scheme. Collections are built lazily on the first
' get. Commands and the list setter all work through SelectedWatermarker, whose setter re-links
' the watermarker's naming scheme to the matching entry in its own list. The DependsOn attributes
' from the PropertyChanged library tie each command property to change notices for Watermarkers or
' SelectedWatermarker.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports PropertyChanged
Imports Zalnomex.Common
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls
Imports Zalnomex.Common.Vault.Views.Windows

Namespace ViewModels
Public Class WatermarkConfigurationControlViewModel
    Implements INotifyPropertyChanged

    Public Sub New(ByVal mainControl As WatermarkConfigurationControl)
        AskForTextEnabled = False
    End Sub

    Public Property AskForTextEnabled As Boolean 

    ''' <summary>
    ''' Backing store for Watermarkers; it can be Nothing until the getter first creates an empty
    ''' collection.
    ''' </summary>
    Public Property _watermarkers As ObservableCollection(Of WatermarkerBase)

    Public Property Watermarkers As ObservableCollection(Of WatermarkerBase)
        Get
            If _watermarkers Is Nothing Then
                _watermarkers = New ObservableCollection(Of WatermarkerBase)()
            End If
            Return _watermarkers
        End Get
        Set(ByVal value As ObservableCollection(Of WatermarkerBase))
            ' The check goes through the getter, so an unset list is created before the reference
            ' comparison; assigning Nothing stores Nothing, and the next get builds a fresh empty
            ' list.
            If Watermarkers Is value Then
                Return
            End If
            _watermarkers = value
            If _watermarkers IsNot Nothing Then
                ' Runs the SelectedWatermarker setter logic; an empty list leaves the selection at
                ' Nothing.
                SelectedWatermarker = _watermarkers.FirstOrDefault
            End If
        End Set
    End Property

    ''' <summary>
    ''' Items are added one at a time, so the collection raises one Add notice per item, and the
    ''' selection is left as it was.
    ''' </summary>
    Public Sub AddWatermarks(ByVal watermarks As IEnumerable(Of WatermarkerBase))
        For Each watermark As WatermarkerBase In watermarks
            Watermarkers.Add(watermark)
        Next
    End Sub

    Private Property _selectedWatermarker As WatermarkerBase
    Public Property SelectedWatermarker As WatermarkerBase
        Get
            Return _selectedWatermarker
        End Get
        Set(ByVal value As WatermarkerBase)
            If _selectedWatermarker Is value Then
                Return
            End If
            _selectedWatermarker = value


            ' Only a watermarker that already has a naming scheme is touched; one with none keeps
            ' Nothing.
            If _selectedWatermarker IsNot Nothing AndAlso _selectedWatermarker.NamingScheme IsNot Nothing Then


                ' Swaps the scheme for the entry in NamingSchemes with the same Name, so a list
                ' bound to NamingSchemes holds the selected item; with no name match the scheme
                ' becomes Nothing.
                _selectedWatermarker.NamingScheme = _selectedWatermarker.NamingSchemes.FirstOrDefault(Function(x)
                                                                                                          Return x.Name = _selectedWatermarker.NamingScheme.Name
                                                                                                      End Function)

            End If
        End Set

    End Property

    Private Property _fonts As ObservableCollection(Of String)

    Public Property Fonts As ObservableCollection(Of String)
        Get
            If _fonts Is Nothing Then
                _fonts = New ObservableCollection(Of String)()
                ' Fixed font names are built once on the first get and kept as written, with their
                ' mixed case.
                _fonts.Add("ITCBLKAD")
                _fonts.Add("Courier")
                _fonts.Add("Courier-Bold")
                _fonts.Add("Courier-BoldOblique")
                _fonts.Add("Courier-Oblique")
                _fonts.Add("FRSCRIPT")
                _fonts.Add("Helvetica")
                _fonts.Add("Helvetica-Bold")
                _fonts.Add("Helvetica-BoldOblique")
                _fonts.Add("Helvetica-Oblique")
                _fonts.Add("Symbol")
                _fonts.Add("Times-Italic")
                _fonts.Add("times")
                _fonts.Add("VLADIMIR")
                _fonts.Add("ZapfDingbats")
            End If
            Return _fonts
        End Get
        Set(ByVal value As ObservableCollection(Of String))
            If Fonts Is value Then
                Return
            End If
            _fonts = value
        End Set
    End Property

    Private Property _fontTypes As ObservableCollection(Of FontType)

    Public Property FontTypes As ObservableCollection(Of FontType)
        Get
            If _fontTypes Is Nothing Then
                _fontTypes = New ObservableCollection(Of FontType)()
                ' Font kinds are offered in the order Text, then Image.
                _fontTypes.Add(FontType.Text)
                _fontTypes.Add(FontType.Image)
            End If
            Return _fontTypes
        End Get
        Set(ByVal value As ObservableCollection(Of FontType))
            If FontTypes Is value Then
                Return
            End If
            _fontTypes = value
        End Set
    End Property

    Private _removeSelectedWatermarkCommand As RelayCommand
    <DependsOn("Watermarkers", "SelectedWatermarker")>
    Public ReadOnly Property RemoveSelectedWatermarkCommand() As RelayCommand
        Get
            ' Each get builds a new RelayCommand and passes it with the backing field to
            ' ProcessService.AssignCommand; bindings see whatever that call returns.
            Return ProcessService.AssignCommand(_removeSelectedWatermarkCommand, New RelayCommand(AddressOf RemoveSelectedWatermark))
        End Get
    End Property

    Private Sub RemoveSelectedWatermark()
        If SelectedWatermarker IsNot Nothing Then
            ' Selection then moves to the first remaining item. For example, removing B from [A,
            ' B, C] leaves [A, C] with A selected, and removing the last item leaves Nothing
            ' selected.
            Watermarkers.Remove(SelectedWatermarker)
            SelectedWatermarker = Watermarkers.FirstOrDefault
        End If
    End Sub


    Private _addNewWatermarkCommand As RelayCommand
    <DependsOn("Watermarkers")>
    Public ReadOnly Property AddNewWatermarkCommand() As RelayCommand
        Get
            Return ProcessService.AssignCommand(_addNewWatermarkCommand, New RelayCommand(AddressOf AddNewWatermark))
        End Get
    End Property

    Private Sub AddNewWatermark()
        Dim watermarkerNameResult As (Common.Enums.DialogResult, String) = DialogService.GetStringFromUser("Enter name", Nothing)
        ' Any dialog outcome other than Yes cancels with no change; the name itself is not
        ' checked, so empty or repeated names are accepted.
        If watermarkerNameResult.Item1 <> Common.Enums.DialogResult.Yes Then Return

        Watermarkers.Add(New WatermarkerBase(watermarkerNameResult.Item2))
        ' The new item was appended at the end, so LastOrDefault selects it.
        SelectedWatermarker = Watermarkers.LastOrDefault
    End Sub


    Private _editNamingSchemesCommand As RelayCommand
    <DependsOn("SelectedWatermarker")>
    Public ReadOnly Property EditNamingSchemesCommand() As RelayCommand
        Get
            Return ProcessService.AssignCommand(_editNamingSchemesCommand, New RelayCommand(AddressOf EditNamingSchemes))
        End Get
    End Property

    Private Sub EditNamingSchemes()
        If SelectedWatermarker Is Nothing Then Return
        Dim namingSchemeConfigurationWindow As NamingSchemeConfigurationWindow = New NamingSchemeConfigurationWindow
        namingSchemeConfigurationWindow.NamingSchemeConfigurationControl.ViewModel.NamingSchemes = SelectedWatermarker.NamingSchemes
        ' ShowDialog blocks until the window closes, so the reads below see the final choice made
        ' in the window.
        namingSchemeConfigurationWindow.ShowDialog()
        If namingSchemeConfigurationWindow.NamingSchemeConfigurationControl.ViewModel.SelectedNamingScheme IsNot Nothing Then
            SelectedWatermarker.NamingScheme = namingSchemeConfigurationWindow.NamingSchemeConfigurationControl.ViewModel.SelectedNamingScheme
        End If
        ' If nothing was picked and the watermarker still has no scheme, this falls back to the
        ' first scheme in the window's list, or to Nothing when that list is empty.
        If SelectedWatermarker.NamingScheme Is Nothing Then
            SelectedWatermarker.NamingScheme = namingSchemeConfigurationWindow.NamingSchemeConfigurationControl.ViewModel.NamingSchemes.FirstOrDefault
        End If
    End Sub

    Private _removeNamingSchemeCommand As RelayCommand
    <DependsOn("SelectedWatermarker")>
    Public ReadOnly Property RemoveNamingSchemeCommand() As RelayCommand
        Get
            Return ProcessService.AssignCommand(_removeNamingSchemeCommand, New RelayCommand(AddressOf RemoveNamingScheme))
        End Get
    End Property

    Private Sub RemoveNamingScheme()
        If SelectedWatermarker Is Nothing Then Return
        ' Clears only the chosen scheme; the watermarker's NamingSchemes list is not changed.
        SelectedWatermarker.NamingScheme = Nothing
    End Sub

    ''' <summary>
    ''' Declared for INotifyPropertyChanged; no code in this class raises it directly.
    ''' </summary>
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
End Class
End Namespace
