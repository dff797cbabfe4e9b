' Backs the dialog that creates a new path scheme, either from a built-in template or from a typed
' name. The window is passed in so the OK command can close it. The caller reads DialogResult and
' SelectedPathSchemeNameTemplate after the window closes. Choosing a template copies its display
' name into PathSchemeName.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports PropertyChanged
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Utils.ExtensionMethods
Imports Zalnomex.Common.Vault.Views.Windows

Namespace ViewModels
    <AddINotifyPropertyChangedInterface>
    Public Class PathSchemeAddWindowViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property MainWindow As PathSchemeAddWindow

        Public Property DialogResult As DialogResult

        Public Property PathSchemeName As String

        Private Property _selectedPathSchemeNameTemplate As PathSchemeBase

        Public Property SelectedPathSchemeNameTemplate As PathSchemeBase
            Get
                Return _selectedPathSchemeNameTemplate
            End Get
            Set(value As PathSchemeBase)
                _selectedPathSchemeNameTemplate = value
                ' A Nothing selection leaves the typed name as it is rather than clearing it.
                If _selectedPathSchemeNameTemplate IsNot Nothing Then
                    PathSchemeName = _selectedPathSchemeNameTemplate.DisplayName
                End If
            End Set
        End Property

        Public Property OkButtonEnabled As Boolean

        Private Property _PathSchemeNameTemplates As ObservableCollection(Of PathSchemeBase)

        Public Property PathSchemeNameTemplates As ObservableCollection(Of PathSchemeBase)
            Get
                ' The list is built on first read, so each view model instance gets its own
                ' one-template list. A collection assigned through the setter is used instead, and
                ' is only rebuilt if it is set to Nothing.
                If _PathSchemeNameTemplates Is Nothing Then
                    _PathSchemeNameTemplates = New ObservableCollection(Of PathSchemeBase)

                    Dim normalTemplate As New PathSchemeBase("Duplicate vault path in temp")
                    ' The items are added in this order: fixed text, the vault FolderPath
                    ' property, then replacing "$" with nothing and "/" with a backslash.
                    normalTemplate.SchemeItems.Add(New PathSchemeItemStatic() With {
                                                   .StaticText = "C:\Temp"})
                    normalTemplate.SchemeItems.Add(New PathSchemeItemPropertyVault With {
                        .PropertyDefinition = ToPropertyDefinition("FolderPath")
                    })
                    normalTemplate.SchemeItems.Add(New PathSchemeItemStringReplacer With {
                                                   .From = "$",
                                                   .To = String.Empty})
                    normalTemplate.SchemeItems.Add(New PathSchemeItemStringReplacer With {
                                                   .From = "/",
                                                   .To = "\"})
                    _PathSchemeNameTemplates.Add(normalTemplate)
                End If
                Return _PathSchemeNameTemplates
            End Get
            Set(value As ObservableCollection(Of PathSchemeBase))
                _PathSchemeNameTemplates = value
            End Set
        End Property

        Sub New(mainWindow As PathSchemeAddWindow)
            ' Defaults to Cancel, so closing the window any way other than OK reports Cancel to
            ' the caller.
            Me.DialogResult = DialogResult.Cancel
            Me.MainWindow = mainWindow
        End Sub


#Region "DelegateCommand OkCommand"

        Public ReadOnly Property OkCommand() As RelayCommand
            Get
                ' The If operator returns the stored command when the field is set, and only
                ' otherwise builds a new RelayCommand through ProcessService.AssignCommand.
                Return If(m_okCommand, ProcessService.AssignCommand(m_okCommand, New RelayCommand(AddressOf OkClick)))
            End Get
        End Property

        Private m_okCommand As RelayCommand
        Private Sub OkClick(x As Object)
            DialogResult = DialogResult.OK
            ' With no template chosen, a new scheme is made from the typed name. A chosen template
            ' is returned as it is, so a name edited after choosing it is not applied.
            If SelectedPathSchemeNameTemplate Is Nothing Then
                SelectedPathSchemeNameTemplate = New PathSchemeBase(PathSchemeName)
            End If
            ' DialogResult is set before closing because the caller reads it once the window is
            ' gone.
            MainWindow.Close()
        End Sub


#End Region

    End Class
End Namespace
