' Drives a batch run over the files listed in a FileListControl. Its two commands are handed to
' that control's view model and run there. StartBatch opens each file in order, lets subscribers
' to OnProcessFile change it, optionally saves it and purges old versions, then closes it.
' Progress and errors are reported back through the file list view model. A second command removes
' plain AutoCAD DWGs from the list and keeps Inventor DWGs.
Imports PropertyChanged
Imports System.ComponentModel
Imports System.Windows
Imports Zalnomex.Common.Inventor.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Views.Controls
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Extensions
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Vault.Services
Imports Inventor

Namespace ViewModels
    Public Class BatchWorkWindowViewModel
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Handlers receive the opened document ByRef, once per file, between opening it and the
        ''' optional save.
        ''' </summary>
        Public Delegate Sub OnProcessFileEventHandler(ByRef doc As Document)
        Public Event OnProcessFile As OnProcessFileEventHandler

        ''' <summary>
        ''' The commands are created here through their getters and pushed to the file list view
        ''' model, which is where the user triggers them.
        ''' </summary>
        Public Sub New(fileListControl As FileListControl, appSilent As Boolean, saveFile As Boolean, Optional purgeOldVersions As Boolean = False)
            Me._saveFile = saveFile
            Me._purgeOldVersions = purgeOldVersions

            Me.App = InventorService.Instance.InventorApplication

            Me._fileListControl = fileListControl

            Me._applicationSilent = appSilent

            fileListControl.ViewModel.StartBatchCommand = StartBatchCommand
            fileListControl.ViewModel.RemoveAutocadDwgsFromListCommand = RemoveAutocadDwgsFromListCommand
        End Sub

        Public Sub Log(message As String, processState As ProcessState)
            Me._fileListControl.ViewModel.Log(message, processState)
        End Sub

        Private _fileListControl As FileListControl
        Private _applicationSilent As Boolean
        Private _saveFile As Boolean
        Private _purgeOldVersions As Boolean

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        <AlsoNotifyFor(NameOf(StartBatchCommand), NameOf(RemoveAutocadDwgsFromListCommand))>
        Public Property App As Global.Inventor.Application
            Get
                ' The getter falls back to starting Inventor when the constructor found no running
                ' instance, so reading App can launch the application.
                If _app Is Nothing Then
                    _app = InventorService.StartInventor(False, False, True)
                End If
                Return _app
            End Get
            Set(value As Global.Inventor.Application)
                If Equals(_app, value) Then Return
                _app = value
            End Set
        End Property

        Private _app As Global.Inventor.Application


#Region "Start batch"

        Public ReadOnly Property StartBatchCommand As RelayCommand
            Get
                ' The If operator evaluates the AssignCommand call only while the backing field is
                ' Nothing.
                Return If(_startBatchCommand, ProcessService.AssignCommand(_startBatchCommand, New RelayCommand(Sub() StartBatch())))
            End Get
        End Property

        Private _startBatchCommand As RelayCommand

        Private Sub StartBatch()
            Try
                Me._fileListControl.ViewModel.StopBatch = False
                ' The upper bound is evaluated once, so the loop runs over the count the list had
                ' when the batch started.
                For i As Integer = 0 To Me._fileListControl.ViewModel.Files.Count - 1
                    Dim tmpDoc As _Document = Nothing
                    Try
                        Me.App.SilentOperation = Me._applicationSilent
                        Me._fileListControl.ViewModel.OnProcessFile(i, BeforeOrAfter.Before, "", ProcessState.StartEnd)
                        ' Pumping pending UI messages here gives a stop request a chance to set
                        ' StopBatch before the next check. Returning from inside Try still runs
                        ' the Finally block.
                        ProcessService.DoEvents(0.1)
                        If _fileListControl.ViewModel.StopBatch Then
                            Me.Log("Stop batch", ProcessState.Err)
                            Return
                        End If
                        ProcessService.DoEvents(0.1)
                        Dim tmpFullFileName As String = CStr(Me._fileListControl.ViewModel.Files(i).FullName)

                        ' A save needs write access, so attributes such as read-only are cleared
                        ' first.
                        If Me._saveFile Then System.IO.File.SetAttributes(tmpFullFileName, System.IO.FileAttributes.Normal)

                        tmpDoc = Me.App.Documents.Open(tmpFullFileName, True)
                        RaiseEvent OnProcessFile(tmpDoc)

                        ProcessService.DoEvents(0.1)

                        If Me._saveFile Then
                            tmpDoc.Save()
                            ProcessService.DoEvents()

                            If Me._purgeOldVersions Then InventorService.Instance.PurgeOldVersions(tmpDoc.FullFileName)
                        End If

                        ProcessService.DoEvents(0.1)

                        tmpDoc.Close(True)
                        ProcessService.DoEvents(0.1)

                        Me._fileListControl.ViewModel.OnProcessFile(i, BeforeOrAfter.After, "", ProcessState.StartEnd)
                    Catch ex As Exception
                        ' On any failure the file is reported as an error and closed if it was
                        ' opened, with close errors ignored. Exit For then ends the whole batch,
                        ' so the remaining files are not processed.
                        Me._fileListControl.ViewModel.OnProcessFile(i, BeforeOrAfter.After, ex.Message, ProcessState.Err)
                        If tmpDoc IsNot Nothing Then
                            Try
                                tmpDoc.Close(True)
                            Catch
                            End Try
                        End If
                        Exit For
                    End Try
                Next
            Catch ex As Exception
                MessageBox.Show("Error update document: " + ex.Message, "Error update document", MessageBoxButton.OK, MessageBoxImage.Error)
            Finally
                ' Silent mode is switched off only when this run switched it on.
                If Me._applicationSilent AndAlso Me.App IsNot Nothing Then Me.App.SilentOperation = False
            End Try
        End Sub

#End Region

#Region "Remove Not Inventor Document From List"

        Public ReadOnly Property RemoveAutocadDwgsFromListCommand As RelayCommand
            Get
                Return If(_removeAutocadDwgsFromListCommand, ProcessService.AssignCommand(_removeAutocadDwgsFromListCommand, New RelayCommand(Sub() RemoveAutocadDwgsFromList())))
            End Get
        End Property

        Private _removeAutocadDwgsFromListCommand As RelayCommand

        Private Sub RemoveAutocadDwgsFromList()
            Try
                ' A file goes when its upper-cased name ends in DWG, as in "a.dwg" becoming
                ' "A.DWG", and the FileManager does not recognise it as an Inventor DWG. ToArray
                ' takes a snapshot first, because removing items from the collection while
                ' enumerating it directly would throw.
                For Each tmpFile As WorkfolderEntity In Me._fileListControl.ViewModel.Files.Where(Function(x) x.FullName.ToUpper.EndsWith("DWG") AndAlso Not Me.App.FileManager.IsInventorDWG(x.FullName)).ToArray
                    Me._fileListControl.ViewModel.Files.Remove(tmpFile)
                Next
            Catch ex As Exception
                MessageBox.Show("Error: " + ex.Message, "Error", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End Sub

#End Region

    End Class
End Namespace
