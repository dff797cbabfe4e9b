' Backs a window for editing the list values of Vault property definitions. PropertyDefinitions
' lazily offers the active, non-system definitions sorted by display name. Choosing one through
' SelectedPropertyDefinition loads its current list values into ListValues as newline-separated
' text. Changing the selection first writes the edited ListValues of the previous definition back
' through the Vault property service, so _selectedPropertyDefinitionInfo has to keep describing
' the definition whose values ListValues holds.
#Region "Imports"

Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Autodesk.Connectivity.WebServices
Imports PropertyChanged
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Views.Windows

#End Region

Namespace ViewModels

    Public Class PropertyDefinitionConfigurationWindowViewModel
        Implements INotifyPropertyChanged

#Region "Methods"

        Public Sub New(mainWindow As PropertyDefinitionConfigurationWindow)

            Me.MainWindow = mainWindow

        End Sub

#End Region

#Region "Properties"

        Public Property MainWindow As PropertyDefinitionConfigurationWindow

        ''' <summary>
        ''' Editable text with one list value per line; filled from the server when a definition is
        ''' selected and parsed back into an array when the selection changes.
        ''' </summary>
        Public Property ListValues As String = String.Empty

        Private ReadOnly Property VaultService As VaultService
            Get
                Return VaultService.Instance
            End Get
        End Property

        ''' <summary>
        ''' Info fetched for the current selection; kept so its PropDef, content-source
        ''' configurations and constraints can be passed back unchanged when the edited values are
        ''' saved.
        ''' </summary>
        Private Property _selectedPropertyDefinitionInfo As PropDefInfo

        Private Property _selectedPropertyDefinition As PropDef

        Public Property SelectedPropertyDefinition As PropDef
            Get
                Return _selectedPropertyDefinition
            End Get
            Set(value As PropDef)

                If Object.Equals(Me.SelectedPropertyDefinition, value) Then
                    Exit Property
                End If

                ' Saving happens here, before the new value is stored, so the edits go to the
                ' definition being left. Nothing is saved on the first selection or when
                ' ListValues is blank, so clearing the text does not clear the server list.
                If Me._selectedPropertyDefinitionInfo IsNot Nothing Then

                    If Not String.IsNullOrWhiteSpace(Me.ListValues) Then

                        Dim _newValues As New List(Of String)

                        Dim valueList = Me.ListValues.Split(Environment.NewLine)

                        For Each item In valueList

                            ' Blank or whitespace-only lines are skipped and the rest are trimmed,
                            ' so the lines "A", " B " and "" become A and B.
                            If item = "" OrElse item = " " OrElse item = String.Empty OrElse item = Environment.NewLine OrElse String.IsNullOrEmpty(item) OrElse String.IsNullOrWhiteSpace(item) OrElse item = vbLf Then
                                Continue For
                            End If

                            _newValues.Add(item.Trim)

                        Next

                        ' If every line was skipped, Nothing is sent instead of an empty array.
                        Me.VaultService.Connection.WebServiceManager.PropertyService.UpdatePropertyDefinitionInfo(Me._selectedPropertyDefinitionInfo.PropDef, Me._selectedPropertyDefinitionInfo.EntClassCtntSrcPropCfgArray, Me._selectedPropertyDefinitionInfo.PropConstrArray, If(_newValues.Any(), _newValues.ToArray(), Nothing))

                    End If

                End If

                _selectedPropertyDefinition = value

                If Me._selectedPropertyDefinition IsNot Nothing Then

                    Me.ListValues = String.Empty

                    ' Looks up the full info for this definition's id alone and takes the first
                    ' result. The values are then joined line by line below, so list values 1 and
                    ' 2 give "1" & NewLine & "2".
                    Me._selectedPropertyDefinitionInfo = Me.VaultService.Connection.WebServiceManager.PropertyService.GetPropertyDefinitionInfosByEntityClassId(Nothing, Me._selectedPropertyDefinition.Id.ToSingleArray).First

                    If Me._selectedPropertyDefinitionInfo.ListValArray IsNot Nothing Then
                        For Each item In Me._selectedPropertyDefinitionInfo.ListValArray

                            If String.IsNullOrEmpty(Me.ListValues) Then
                                Me.ListValues += item.ToString
                            Else
                                Me.ListValues += Environment.NewLine & item.ToString
                            End If

                        Next
                    End If

                End If

            End Set
        End Property

        Private Property _propertyDefinitions As ObservableCollection(Of PropDef)

        Public Property PropertyDefinitions As ObservableCollection(Of PropDef)
            Get
                If Me._propertyDefinitions Is Nothing Then
                    Me._propertyDefinitions = New ObservableCollection(Of PropDef)

                    Me.VaultService.AllPropertyDefinitions.Where(Function(x) x.IsAct AndAlso Not x.IsSys).OrderBy(Function(x) x.DispName).ToList.ForEach(Sub(x) Me._propertyDefinitions.Add(x))

                End If

                Return Me._propertyDefinitions
            End Get
            Set(value As ObservableCollection(Of PropDef))

                If Object.Equals(Me.PropertyDefinitions, value) Then
                    Exit Property
                End If

                Me._propertyDefinitions = value
            End Set
        End Property

#End Region

#Region "Implements"

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region

    End Class

End Namespace
