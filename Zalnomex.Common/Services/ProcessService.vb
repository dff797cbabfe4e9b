Imports System.Reflection
Imports System.Threading
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Interop
Imports System.Windows.Threading
Imports Zalnomex.Common.Enums

Namespace Services
    ''' <summary>
    ''' Helpers around the running process: commands, waiting while the current thread's messages
    ''' are processed, window ownership, error messages and ending other programs. A module, so
    ''' files importing Zalnomex.Common.Services may call its members unqualified.
    ''' </summary>
    Public Module ProcessService

#Region "Commands"
        ''' <summary>
        ''' Stores the command in the field and returns it, so a property getter can create its
        ''' command on first read.
        ''' </summary>
        Public Function AssignCommand(Of T)(ByRef command As T, value As T) As T
            command = value
            Return command
        End Function
#End Region

#Region "Events"
        ''' <summary>
        ''' Processes the messages waiting on the current thread, so bound views refresh, and then
        ''' keeps processing them for the given number of seconds.
        ''' </summary>
        Public Sub DoEvents(Optional seconds As Double = 0)
            ProcessMessages(seconds)
        End Sub

        ''' <summary>
        ''' Gives another program time: waits the given number of seconds while the current
        ''' thread's messages go on being processed.
        ''' </summary>
        Public Sub ProcessEvents(seconds As Double)
            ProcessMessages(seconds)
        End Sub

        Private Sub ProcessMessages(seconds As Double)
            Dim watch = Stopwatch.StartNew()
            Do
                Dim frame As New DispatcherFrame()
                Dispatcher.CurrentDispatcher.BeginInvoke(DispatcherPriority.Background,
                                                         New DispatcherOperationCallback(AddressOf ExitFrame), frame)
                Dispatcher.PushFrame(frame)
                If watch.Elapsed.TotalSeconds >= seconds Then Exit Do
                Thread.Sleep(CInt(Math.Min(50, Math.Max(1, (seconds - watch.Elapsed.TotalSeconds) * 1000))))
            Loop
        End Sub

        Private Function ExitFrame(frame As Object) As Object
            DirectCast(frame, DispatcherFrame).Continue = False
            Return Nothing
        End Function
#End Region

#Region "Windows"
        ''' <summary>
        ''' Makes the main window of this process the owner of the WPF window, so it stays in front
        ''' of the host program.
        ''' </summary>
        Public Sub SetCurrentProcessAsWindowOwner(window As System.Windows.Window)
            Dim helper As New WindowInteropHelper(window)
            helper.Owner = Process.GetCurrentProcess().MainWindowHandle
        End Sub

        ''' <summary>
        ''' Wheel handler for a ScrollViewer around a list: the ScrollViewer (the sender) scrolls,
        ''' instead of the inner list swallowing the wheel.
        ''' </summary>
        Public Sub ListViewScrollViewer_PreviewMouseWheel(sender As Object, e As MouseWheelEventArgs)
            Dim scrollViewer = DirectCast(sender, ScrollViewer)
            scrollViewer.ScrollToVerticalOffset(scrollViewer.VerticalOffset - e.Delta)
            e.Handled = True
        End Sub

        Public Sub ShowErrorMessagebox(ex As Exception)
            ShowErrorMessagebox(ex.Message)
        End Sub

        Public Sub ShowErrorMessagebox(message As String)
            System.Windows.MessageBox.Show(message, "Error", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
        End Sub
#End Region

#Region "Processes"
        ''' <summary>
        ''' Ends every running process with this name (without ".exe") and waits for each to exit.
        ''' </summary>
        Public Sub Kill(processName As String)
            For Each runningProcess In Process.GetProcessesByName(processName)
                Using runningProcess
                    If Not runningProcess.HasExited Then
                        runningProcess.Kill()
                        runningProcess.WaitForExit()
                    End If
                End Using
            Next
        End Sub

        Public Sub KillWord()
            Kill("WINWORD")
        End Sub

        Public Sub KillExcel()
            Kill("EXCEL")
        End Sub

        Public Sub KillVisio()
            Kill("VISIO")
        End Sub

        Public Sub KillPowerPoint()
            Kill("POWERPNT")
        End Sub

        Public Sub KillAutocad()
            Kill("acad")
        End Sub

        ''' <summary>
        ''' Works out which program a call came from: the entry assembly's name is checked first,
        ''' then the calling assembly's, then the comment. Other when none names a known program.
        ''' </summary>
        Public Function GetExecutingAssembly(entryAssembly As Assembly, callingAssembly As Assembly, comment As String) As ExecutingAssembly
            For Each source As String In {entryAssembly?.GetName().Name, callingAssembly?.GetName().Name, comment}
                If String.IsNullOrEmpty(source) Then Continue For
                If source.IndexOf("JobProcessor", StringComparison.OrdinalIgnoreCase) >= 0 Then Return ExecutingAssembly.JobProcessor
                If source.IndexOf("Inventor", StringComparison.OrdinalIgnoreCase) >= 0 Then Return ExecutingAssembly.Inventor
                If source.IndexOf("Autocad", StringComparison.OrdinalIgnoreCase) >= 0 OrElse
                   source.IndexOf("acad", StringComparison.OrdinalIgnoreCase) >= 0 Then Return ExecutingAssembly.Autocad
                If source.IndexOf("Explorer", StringComparison.OrdinalIgnoreCase) >= 0 Then Return ExecutingAssembly.VaultExplorer
            Next
            Return ExecutingAssembly.Other
        End Function
#End Region

    End Module
End Namespace
