Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils

Namespace ViewModels
    ''' <summary>
    ''' A list of file extensions the user adds to and removes from; the list is the caller's
    ''' collection, so changes go straight into its configuration.
    ''' </summary>
    Public Class FileExtensionListViewViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property FileExtensions As New ObservableCollection(Of FileExtension)

        Public Property SelectedFileExtension As FileExtension

        Public ReadOnly Property AddFileExtensionCommand As RelayCommand
            Get
                Return If(_addFileExtensionCommand, ProcessService.AssignCommand(_addFileExtensionCommand, New RelayCommand(AddressOf AddFileExtension)))
            End Get
        End Property
        Private _addFileExtensionCommand As RelayCommand

        Public ReadOnly Property RemoveFileExtensionCommand As RelayCommand
            Get
                Return If(_removeFileExtensionCommand, ProcessService.AssignCommand(_removeFileExtensionCommand, New RelayCommand(AddressOf RemoveFileExtension)))
            End Get
        End Property
        Private _removeFileExtensionCommand As RelayCommand

        ''' <summary>
        ''' Adds the extension as the user enters it, surrounding blanks removed.
        ''' </summary>
        Private Sub AddFileExtension()
            Dim answer = DialogService.GetStringFromUser("Enter extension", Nothing)
            If answer.result <> DialogResult.OK OrElse String.IsNullOrWhiteSpace(answer.input) Then Return
            Dim fileExtension As New FileExtension(answer.input.Trim())
            FileExtensions.Add(fileExtension)
            SelectedFileExtension = fileExtension
        End Sub

        Private Sub RemoveFileExtension()
            If SelectedFileExtension IsNot Nothing Then FileExtensions.Remove(SelectedFileExtension)
        End Sub
    End Class
End Namespace
