' View model for a dialog that picks one item type to add to a naming scheme. The offered items
' come from ConfigurationService.GetNewNamingSchemeItemsList. Model state name items and vault
' parent item property items are held back unless their enable flags are set. The list is built
' once and cached, so the flags must be set before NamingSchemeItems is first read. OK sets
' DialogResult to Ok and closes the window, leaving SelectedNamingSchemeItem as the choice.
Imports System.ComponentModel
Imports PropertyChanged
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Views.Windows

Namespace ViewModels

    Public Class NamingSchemeItemAddWindowViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Property DialogResult As DialogResult = DialogResult.Cancel

        Property MainWindow As NamingSchemeItemAddWindow

        ''' <summary>
        ''' Both flags default to False and are read only while the list is first built. Changing
        ''' them later does not change the list.
        ''' </summary>
        Property EnableModelStateNamingSchemeItem As Boolean = False
        Property EnableVaultPropertyParentItemNamingSchemeItem As Boolean = False

        Property OkButtonEnabled As Boolean

        Property SelectedNamingSchemeItem As NamingSchemeItemBase

        Private Property _namingSchemeItems As ObjectModel.ObservableCollection(Of NamingSchemeItemBase)

        Property NamingSchemeItems As ObjectModel.ObservableCollection(Of NamingSchemeItemBase)
            Get
                If _namingSchemeItems Is Nothing Then
                    _namingSchemeItems = New ObjectModel.ObservableCollection(Of NamingSchemeItemBase)
                    For Each item As NamingSchemeItemBase In Services.ConfigurationService.GetNewNamingSchemeItemsList()
                        ' Each check lets an item through unless it is of the restricted type and
                        ' its flag is off. With both flags False, both restricted types are
                        ' dropped and every other item is kept.
                        If Not TypeOf item Is NamingSchemeItemModelStateName OrElse EnableModelStateNamingSchemeItem Then
                            If Not TypeOf item Is NamingSchemeItemPropertyVaultParentItem OrElse EnableVaultPropertyParentItemNamingSchemeItem Then
                                _namingSchemeItems.Add(item)
                            End If
                        End If
                    Next
                End If
                Return _namingSchemeItems
            End Get
            Set(value As ObjectModel.ObservableCollection(Of NamingSchemeItemBase))
                _namingSchemeItems = value
            End Set
        End Property

        Public Sub New(mainWindow As NamingSchemeItemAddWindow)
            Me.MainWindow = mainWindow
        End Sub


#Region " Command Methods "

        Private _okCommand As RelayCommand
        ''' <summary>
        ''' Only MainWindow is listed, so OkCommand is not re-evaluated when the selection changes.
        ''' </summary>
        <DependsOn(NameOf(MainWindow))>
        ReadOnly Property OkCommand As RelayCommand
            Get
                Return If(_okCommand, ProcessService.AssignCommand(_okCommand,
                                                                   New RelayCommand(AddressOf OkClick)))
            End Get
        End Property

        Private Sub OkClick(x As Object)
            ' No selection check is made, so the result can be Ok with SelectedNamingSchemeItem
            ' still Nothing.
            DialogResult = DialogResult.Ok

            MainWindow.Close()
        End Sub

#End Region

    End Class
End Namespace
