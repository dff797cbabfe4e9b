' Lets the user pick a Content Center category or family from a tree and places each of its
' non-suppressed members into the active assembly. The constructor reads the Inventor application
' from InventorService and loads the top-level tree nodes. The selected item's Tag decides which
' families are generated. Generation runs inside one command call, stacks members along Y and
' reports progress through Status. A flag shared with the stop command, and reset at each start,
' can end the run early.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports Inventor
Imports Zalnomex.Common.Inventor.Models
Imports Zalnomex.Common.Inventor.Services
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils

Namespace ViewModels
    Public Class ContentCenterTreeViewViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Needs InventorService.Instance to already hold an application. Each direct child of the
        ''' Content Center top node becomes one root item, passed in together with its display name.
        ''' </summary>
        Sub New()
            ContentCenterItems = New ObservableCollection(Of ContentCenterItem)
            App = InventorService.Instance.InventorApplication
            CreateContentCenterFamilyMembersCommandVisible = True
            _stopGenerateMembers = False

            For Each Topnode As ContentTreeViewNode In App.ContentCenter.TreeViewTopNode.ChildNodes
                Dim newItem As New ContentCenterItem(Topnode, Topnode.DisplayName)
                ContentCenterItems.Add(newItem)
            Next
        End Sub

        Private _ContentCenterItems As ObservableCollection(Of ContentCenterItem)
        Public Property ContentCenterItems As ObservableCollection(Of ContentCenterItem)
            Get
                Return _ContentCenterItems
            End Get
            Set
                If Object.Equals(ContentCenterItems, Value) Then Return

                _ContentCenterItems = Value
                OnPropertyChanged(NameOf(ContentCenterItems))
            End Set
        End Property

        Private _SelectedContentCenterItem As ContentCenterItem
        Public Property SelectedContentCenterItem As ContentCenterItem
            Get
                Return _SelectedContentCenterItem
            End Get
            Set
                If Object.Equals(_SelectedContentCenterItem, Value) Then Return

                _SelectedContentCenterItem = Value
                ' The command's change is raised too, so bindings re-read it whenever the
                ' selection changes.
                OnPropertyChanged(NameOf(CreateContentCenterFamilyMembersCommand))
                OnPropertyChanged(NameOf(SelectedContentCenterItem))
            End Set
        End Property

        Private _App As Global.Inventor.Application
        Public Property App As Global.Inventor.Application
            Get
                Return _App
            End Get
            Set
                If Object.Equals(_App, Value) Then Return

                _App = Value
                ' As with the selection, a new application makes bindings re-read the generate
                ' command.
                OnPropertyChanged(NameOf(CreateContentCenterFamilyMembersCommand))
                OnPropertyChanged(NameOf(App))
            End Set
        End Property

        Private _Status As String
        Public Property Status As String
            Get
                Return _Status
            End Get
            Set
                ' Uses an ordinal compare, so any change in the text, including a change of case
                ' alone, is announced.
                If String.Equals(_Status, Value, StringComparison.Ordinal) Then Return

                _Status = Value
                OnPropertyChanged(NameOf(Status))
            End Set
        End Property

        Private _CreateContentCenterFamilyMembersCommandVisible As Boolean
        Public Property CreateContentCenterFamilyMembersCommandVisible As Boolean
            Get
                Return _CreateContentCenterFamilyMembersCommandVisible
            End Get
            Set
                If _CreateContentCenterFamilyMembersCommandVisible = Value Then Return

                _CreateContentCenterFamilyMembersCommandVisible = Value
                OnPropertyChanged(NameOf(CreateContentCenterFamilyMembersCommandVisible))
            End Set
        End Property

        ''' <summary>
        ''' Shared between the stop command and the generate loop. The loop reads it once per
        ''' non-suppressed row, so a stop takes effect before the next member is created.
        ''' </summary>
        Private _stopGenerateMembers As Boolean

        Private _stopGenerateMembersCommand As RelayCommand
        Public ReadOnly Property StopGenerateMembersCommand As RelayCommand
            Get
                Return ProcessService.AssignCommand(_stopGenerateMembersCommand, New RelayCommand(Sub() StopGenerateMembers))
            End Get
        End Property

        ''' <summary>
        ''' Status keeps this cancel text because the generate loop then returns without writing its
        ''' final status or fitting the view.
        ''' </summary>
        Public Sub StopGenerateMembers()
            _stopGenerateMembers = True
            Status = "Generate canceled"
        End Sub

        Private _createContentCenterFamilyMembersCommand As RelayCommand
        Public ReadOnly Property CreateContentCenterFamilyMembersCommand As RelayCommand
            Get
                Return ProcessService.AssignCommand(_createContentCenterFamilyMembersCommand, New RelayCommand(Sub() CreateContentCenterFamilyMembers()))
            End Get
        End Property

        Public Sub CreateContentCenterFamilyMembers()
            Dim listOfContentFamilysToCreate As New List(Of ContentFamily)
            ' Reset here so that a stop from an earlier run does not end this one at once.
            _stopGenerateMembers = False
            Dim NumberOfMembersToCreate As Integer = 0

            If SelectedContentCenterItem Is Nothing Then Return

            ' A tree node contributes every family listed directly on it, and a family item
            ' contributes only itself. The total counts every table row, suppressed ones included,
            ' while only non-suppressed rows are created below.
            If TypeOf SelectedContentCenterItem.Tag Is ContentTreeViewNode Then
                Dim ContentTreeViewNode As ContentTreeViewNode = DirectCast(SelectedContentCenterItem.Tag, ContentTreeViewNode)
                For Each ContentFamily As ContentFamily In ContentTreeViewNode.Families
                    listOfContentFamilysToCreate.Add(ContentFamily)


                    NumberOfMembersToCreate += ContentFamily.TableRows.Count
                Next
            End If

            If TypeOf SelectedContentCenterItem.Tag Is ContentFamily Then
                Dim ContentFamily As ContentFamily = DirectCast(SelectedContentCenterItem.Tag, ContentFamily)

                listOfContentFamilysToCreate.Add(ContentFamily)
                NumberOfMembersToCreate += ContentFamily.TableRows.Count
            End If
            Dim oAsmCompDef As AssemblyComponentDefinition ' so we can add instances
            ' Placing needs an assembly's occurrence collection, so any other active document ends
            ' the run with a status message before any member is created.
            If Not TypeOf App.ActiveDocument Is AssemblyDocument Then
                Status = "The active document is not an assembly"
                Return
            End If
            oAsmCompDef = DirectCast(App.ActiveDocument, AssemblyDocument).ComponentDefinition
            Dim Count As Integer = 0
            Dim sPartName As String

            For Each ContentFamily As ContentFamily In listOfContentFamilysToCreate
                ' Reset for each family, so every family's column begins again at Y = 0 instead of
                ' continuing after the previous family.
                Dim yOffset As Double = 0
                For Each ContentTableRow As ContentTableRow In ContentFamily.TableRows
                    ProcessService.DoEvents()
                    If Not ContentTableRow.IsSuppressed Then
                        If _stopGenerateMembers Then Return
                        Try
                            Dim err As MemberManagerErrorsEnum
                            ' CreateMember returns the path of the member file, which is then
                            ' inserted as a new occurrence of the assembly.
                            Dim sFilename As String = ContentFamily.CreateMember(ContentTableRow, err, sPartName)
                            ' Create a translated matrix to put it to one side of existing one.
                            Dim oTG As TransientGeometry = App.TransientGeometry
                            Dim oMatrix As Matrix
                            ' CreateMatrix gives an identity matrix, and cell (2,4) holds its Y
                            ' translation. The member is therefore moved only along Y, by the
                            ' running offset.
                            oMatrix = oTG.CreateMatrix
                            oMatrix.Cell(2, 4) = yOffset
                            Dim newOccurrence As ComponentOccurrence = oAsmCompDef.Occurrences.Add(sFilename, oMatrix)
                            Status = $"Generated {Count}/{NumberOfMembersToCreate} - {sFilename}"

                            Dim minY = newOccurrence.RangeBox.MinPoint.Y
                            Dim maxY = newOccurrence.RangeBox.MaxPoint.Y

                            ' Each member moves the next one up by its own Y extent plus 10%. For
                            ' example, a range box from Y = -1 to Y = 3 has a height of 4, so the
                            ' offset grows by 4.4.
                            yOffset += (maxY - minY) * 1.1
                            Count += 1
                        Catch ex As Exception
                            ' A failure on any one member stops the whole run after the message.
                            ' Members already placed stay in the assembly, and the view is not
                            ' fitted.
                            MessageBox.Show($"Failed place content member: {sPartName} - {ContentTableRow.ContentIdentifier}")
                            Return
                        End Try

                    End If
                Next
            Next
            ' Reached only when every row was handled without a stop or an error.
            App.ActiveView.Fit()
            Status = $"Generate done, created {Count} members"
        End Sub

        Protected Sub OnPropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

    End Class

End Namespace
