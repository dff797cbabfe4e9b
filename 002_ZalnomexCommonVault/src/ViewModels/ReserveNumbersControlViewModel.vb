' Backs the control for reserving a batch of numbers: the constructor loads the "FILE" numbering
' schemes into the scheme control, the generate command asks that control's view model for one
' number per requested count, and the copy command puts the resulting text on the clipboard. Both
' commands share ReservedNumbers, so copying does nothing until generation has filled it, and both
' report through Status.
Imports System.Windows
Imports System.ComponentModel
Imports System.Text
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Views.Controls

Namespace ViewModels

    Public Class ReserveNumbersControlViewModel
        Implements INotifyPropertyChanged

        Public Sub New(mainControl As ReserveNumbersControl)
            Me.MainControl = mainControl
            ' Schemes are loaded here so that a scheme can be selected before GenerateNumbers
            ' runs.
            Me.MainControl.NumberingSchemeControl.ViewModel.LoadSchemes("FILE")
        End Sub

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property MainControl As ReserveNumbersControl

        Public Property RangeToReserve As Integer

        Public Property ReservedNumbers As String

        Public Property Status As String


        Private _generateNumbersCommand As RelayCommand
        Public ReadOnly Property GenerateNumbersCommand As RelayCommand
            Get
                Return If(_generateNumbersCommand, ProcessService.AssignCommand(_generateNumbersCommand, New RelayCommand(AddressOf GenerateNumbers)))
            End Get
        End Property

        ''' <summary>
        ''' A count of zero or less runs no iterations and leaves ReservedNumbers empty, so
        ''' CopyNumbers then exits without copying.
        ''' </summary>
        Private Sub GenerateNumbers()
            If Me.MainControl.NumberingSchemeControl.ViewModel.SelectedScheme Is Nothing Then Return
            Dim numbers As New StringBuilder

            For i As Integer = 1 To Me.RangeToReserve
                Dim number = Me.MainControl.NumberingSchemeControl.ViewModel.GenerateNumber("FILE")
                ' AppendLine ends every number with a line break, including the last one.
                numbers.AppendLine(number)
            Next

            Me.ReservedNumbers = numbers.ToString()

            Me.Status = $"Generated {Me.RangeToReserve} numbers.."
        End Sub

        Private _copyNumbersCommand As RelayCommand
        Public ReadOnly Property CopyNumbersCommand As RelayCommand
            Get
                Return If(_copyNumbersCommand, ProcessService.AssignCommand(_copyNumbersCommand, New RelayCommand(AddressOf CopyNumbers)))
            End Get
        End Property

        Private Sub CopyNumbers()
            If String.IsNullOrWhiteSpace(Me.ReservedNumbers) Then
                Exit Sub
            End If

            Clipboard.SetText(ReservedNumbers)

            ' The trailing line break yields one extra empty piece, so three numbers split into
            ' four pieces and are reported as 3.
            Me.Status = $"Copied {Me.ReservedNumbers.Split(Environment.NewLine).Count - 1} numbers.."

        End Sub

    End Class

End Namespace
