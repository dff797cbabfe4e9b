' View model for a dialog that creates a naming scheme, either from a starter template in a list
' it builds itself or from a typed name alone. Picking a template copies its display name into
' NamingSchemeName, which the user can then edit. The OK command sets DialogResult to Ok, makes
' sure SelectedNamingSchemeNameTemplate holds a scheme, and closes the window. After the window
' closes, DialogResult and SelectedNamingSchemeNameTemplate hold the outcome.
Imports System.ComponentModel
Imports PropertyChanged
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Utils
Imports Zalnomex.Common.Vault.Views.Windows

Namespace ViewModels

    Public Class NamingSchemeAddWindowViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Property MainWindow As NamingSchemeAddWindow

        ''' <summary>
        ''' Cancel is the default, so closing the window any way other than the OK command leaves
        ''' the result at Cancel.
        ''' </summary>
        Property DialogResult As DialogResult = DialogResult.Cancel

        Property NamingSchemeName As String

        Private Property _selectedNamingSchemeNameTemplate As NamingSchemeBase

        Property SelectedNamingSchemeNameTemplate As NamingSchemeBase
            Get
                Return _selectedNamingSchemeNameTemplate
            End Get
            Set(value As NamingSchemeBase)
                _selectedNamingSchemeNameTemplate = value
                ' Setting Nothing keeps whatever name is already there. Any other selection
                ' replaces a typed name with the template's display name.
                If _selectedNamingSchemeNameTemplate IsNot Nothing Then
                    NamingSchemeName = _selectedNamingSchemeNameTemplate.DisplayName
                End If
            End Set
        End Property

        Property OkButtonEnabled As Boolean

        Private Property _namingSchemeNameTemplates As ObjectModel.ObservableCollection(Of NamingSchemeBase)

        Property NamingSchemeNameTemplates As ObjectModel.ObservableCollection(Of NamingSchemeBase)
            Get
                ' The two default templates are built on the first read and cached. Both end with
                ' the attachment extension. The second puts a "-" separator and the vault Revision
                ' property between the name and the extension.
                If _namingSchemeNameTemplates Is Nothing Then
                    _namingSchemeNameTemplates = New ObjectModel.ObservableCollection(Of NamingSchemeBase)

                    Dim namingSchemeMinimal = New NamingSchemeBase("No parent extension")
                    namingSchemeMinimal.SchemeItems.Add(New NamingSchemeItemAttachmentName())
                    namingSchemeMinimal.SchemeItems.Add(New NamingSchemeItemAttachmentExtension())
                    _namingSchemeNameTemplates.Add(namingSchemeMinimal)

                    namingSchemeMinimal = New NamingSchemeBase("With revision, no parent extension")
                    namingSchemeMinimal.SchemeItems.Add(New NamingSchemeItemAttachmentName())
                    namingSchemeMinimal.SchemeItems.Add(New NamingSchemeItemStatic() With {.StaticText = "-"})
                    namingSchemeMinimal.SchemeItems.Add(New NamingSchemeItemPropertyVault() With {.PropertyDefinition = "Revision".ToPropertyDefinition()})
                    namingSchemeMinimal.SchemeItems.Add(New NamingSchemeItemAttachmentExtension())
                    _namingSchemeNameTemplates.Add(namingSchemeMinimal)
                End If
                Return _namingSchemeNameTemplates
            End Get
            Set(value As ObjectModel.ObservableCollection(Of NamingSchemeBase))
                ' Assigning Nothing makes the next read rebuild the two default templates.
                _namingSchemeNameTemplates = value
            End Set
        End Property

        Public Sub New(mainWindow As NamingSchemeAddWindow)
            Me.MainWindow = mainWindow
        End Sub

#Region " Command Methods "

        Private _okCommand As RelayCommand
        ''' <summary>
        ''' Changes to any of these three properties also raise change notification for OkCommand.
        ''' </summary>
        <DependsOn(NameOf(MainWindow), NameOf(NamingSchemeName), NameOf(SelectedNamingSchemeNameTemplate))>
        ReadOnly Property OkCommand As RelayCommand
            Get
                ' Once the command exists, the cached instance is returned. Until then, a new
                ' RelayCommand wrapping OkClick goes to ProcessService.AssignCommand together with
                ' the backing field.
                Return If(_okCommand, ProcessService.AssignCommand(_okCommand,
                                                                   New RelayCommand(AddressOf OkClick)))
            End Get
        End Property

        Private Sub OkClick(x As Object)
            DialogResult = DialogResult.Ok

            ' With no template chosen, a scheme is built from the typed name. Going through the
            ' property setter copies that scheme's DisplayName back into NamingSchemeName.
            If SelectedNamingSchemeNameTemplate Is Nothing Then
                SelectedNamingSchemeNameTemplate = New NamingSchemeBase(NamingSchemeName)
            End If

            ' The result and selection are set before closing, so code that reads them after the
            ' window closes sees Ok and a non-Nothing scheme.
            MainWindow.Close()
        End Sub

#End Region

    End Class
End Namespace
