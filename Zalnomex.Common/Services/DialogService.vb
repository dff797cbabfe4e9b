Imports System.Drawing
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Views.Windows

Namespace Services
    ''' <summary>
    ''' Small dialogs that ask the user for a value.
    ''' </summary>
    Public Class DialogService

        ''' <summary>
        ''' Shows the prompt with a text box holding the default value. Returns how the dialog was
        ''' closed (OK or Cancel) and the text entered.
        ''' </summary>
        Public Shared Function GetStringFromUser(prompt As String, defaultValue As String) As (result As DialogResult, input As String)
            Dim window As New GetStringFromUserWindow(prompt)
            window.ViewModel.SelectedName = defaultValue
            window.ShowDialog()
            Return (window.ViewModel.DialogResult, window.ViewModel.SelectedName)
        End Function

        ''' <summary>
        ''' Asks for a file extension and returns the shell's small icon for it; Nothing when the
        ''' dialog is cancelled or left empty.
        ''' </summary>
        Public Shared Function GetIconByExtension() As Icon
            Dim answer = GetStringFromUser("Enter extension", Nothing)
            If answer.result <> DialogResult.OK OrElse String.IsNullOrWhiteSpace(answer.input) Then Return Nothing
            Dim extension = answer.input.Trim()
            If Not extension.StartsWith(".") Then extension = "." & extension
            Return ImageService.GetIconForExtension(extension, ShellIconSize.SmallIcon)
        End Function

    End Class
End Namespace
