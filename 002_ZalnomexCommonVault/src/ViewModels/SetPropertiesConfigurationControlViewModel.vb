' Backs a configuration control in which each row pairs a Vault property definition with a value
' to set on it. The lists offered to the rows are filled on first read. PropertyDefinitions comes
' from VaultService, and PropertyValues starts from fixed keywords and grows with values users
' add. Assigning SetProperties re-links the loaded rows to those lists. Add and remove commands
' change the row collection and keep FromToVisible in step with whether any rows exist.
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Views.Controls
Imports Autodesk.Connectivity.WebServices
Imports System.Collections.ObjectModel
Imports System.ComponentModel

Namespace ViewModels
    Public Class SetPropertiesConfigurationControlViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property MainControl As SetPropertiesConfigurationControl

        ''' <summary>
        ''' Filled once, on first read, and not refreshed afterwards.
        ''' </summary>
        Private Property _propertyDefinitions As ObservableCollection(Of PropDef)
        Public ReadOnly Property PropertyDefinitions As ObservableCollection(Of PropDef)
            Get
                If _propertyDefinitions Is Nothing Then
                    _propertyDefinitions = New ObservableCollection(Of PropDef)()
                    ' Sorted by display name, so the list appears alphabetically, for example
                    ' "Author" before "Title".
                    For Each propertyDefinition In VaultService.Instance.AllPropertyDefinitions.OrderBy(Function(x) x.DispName)
                        _propertyDefinitions.Add(propertyDefinition)
                    Next
                End If
                Return _propertyDefinitions
            End Get
        End Property

        Private Property _setProperties As ObservableCollection(Of SetProperty)
        Public Property SetProperties As ObservableCollection(Of SetProperty)
            Get
                ' Created empty on first read, so the getter never returns Nothing.
                If _setProperties Is Nothing Then
                    _setProperties = New ObservableCollection(Of SetProperty)()
                End If
                Return _setProperties
            End Get
            Set(value As ObservableCollection(Of SetProperty))
                If Equals(SetProperties, value) Then
                    Return
                End If

                _setProperties = value
                ' True only when the new collection has at least one row.
                FromToVisible = _setProperties IsNot Nothing AndAlso _setProperties.Any()
                If _setProperties IsNot Nothing Then
                    For Each prop In _setProperties
                        ' Replaces each row's definition with the instance from
                        ' PropertyDefinitions that has the same display name, so the row refers to
                        ' an object in the offered list. If no name matches, or the row had no
                        ' definition, the row's definition becomes Nothing.
                        prop.PropertyDefinition = PropertyDefinitions.FirstOrDefault(Function(x) x.DispName = prop.PropertyDefinition?.DispName)
                        ' A row value missing from PropertyValues is added, so it can still be
                        ' chosen. Values already in the list are not added again.
                        If prop.PropertyValue IsNot Nothing AndAlso Not PropertyValues.Any(Function(x) x.Equals(prop.PropertyValue)) Then
                            PropertyValues.Add(CStr(prop.PropertyValue))
                        End If
                    Next
                End If
            End Set
        End Property

        Private Property _propertyValues As ObservableCollection(Of String)
        Public Property PropertyValues As ObservableCollection(Of String)
            Get
                ' Built on first read, starting from the five fixed keyword entries below.
                If _propertyValues Is Nothing Then
                    _propertyValues = New ObservableCollection(Of String)()
                    _propertyValues.Add("Current Date Short")
                    _propertyValues.Add("Current Date Long")
                    _propertyValues.Add("Reset")
                    _propertyValues.Add("Set Blank")
                    _propertyValues.Add("User")
                End If
                Return _propertyValues
            End Get
            Set(value As ObservableCollection(Of String))
                If Equals(PropertyValues, value) Then
                    Return
                End If

                _propertyValues = value
            End Set
        End Property

        Public Sub New(mainControl As SetPropertiesConfigurationControl)
            Me.MainControl = mainControl
            ' The SetProperties getter never returns Nothing and starts empty, so this is False at
            ' construction unless rows were added earlier.
            Me.FromToVisible = SetProperties IsNot Nothing AndAlso SetProperties.Any()
        End Sub

        Private _addSetPropertyCommand As RelayCommand
        Public ReadOnly Property AddSetPropertyCommand As RelayCommand
            Get
                ' Returns the cached command when one exists; otherwise returns the result of
                ' ProcessService.AssignCommand for a new RelayCommand.
                Return If(_addSetPropertyCommand, ProcessService.AssignCommand(_addSetPropertyCommand, New RelayCommand(AddressOf AddConfiguration)))
            End Get
        End Property

        Private Sub AddConfiguration()
            ' Adds a blank row, which leaves at least one row, so FromToVisible becomes True.
            SetProperties.Add(New SetProperty())
            FromToVisible = True
        End Sub

        Private _removeSetPropertyCommand As RelayCommand
        Public ReadOnly Property RemoveSetPropertyCommand As RelayCommand
            Get
                Return If(_removeSetPropertyCommand, ProcessService.AssignCommand(_removeSetPropertyCommand, New RelayCommand(AddressOf RemoveSetProperty)))
            End Get
        End Property

        Private Sub RemoveSetProperty()
            If SetProperties.Any() Then
                ' Removes only the last row. An empty collection is left unchanged.
                SetProperties.Remove(SetProperties.Last())
                FromToVisible = SetProperties.Any()
            End If
        End Sub

        Private _addCustomPropertyValueCommand As RelayCommand
        Public ReadOnly Property AddCustomPropertyValueCommand As RelayCommand
            Get
                Return If(_addCustomPropertyValueCommand, ProcessService.AssignCommand(_addCustomPropertyValueCommand, New RelayCommand(AddressOf AddCustomPropertyValue)))
            End Get
        End Property

        Private Sub AddCustomPropertyValue()
            Dim res = DialogService.GetStringFromUser("Enter name", Nothing)
            ' The entered text is added only when the dialog returns OK. Unlike the SetProperties
            ' setter, no duplicate check is made here.
            If res.Item1 = DialogResult.OK Then
                PropertyValues.Add(res.Item2)
            End If
        End Sub

        ''' <summary>
        ''' True while at least one SetProperty row exists. The constructor, the SetProperties
        ''' setter and both commands keep it in step.
        ''' </summary>
        Public Property FromToVisible As Boolean

    End Class
End Namespace
