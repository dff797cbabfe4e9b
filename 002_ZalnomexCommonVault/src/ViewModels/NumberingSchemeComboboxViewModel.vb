' Builds a Vault numbering-scheme picker and generates file numbers from the user's field entries.
' The constructor hooks the scheme combobox's SelectionChanged event. LoadSchemes fills Schemes
' with active schemes and preselects the default one. Each selection change rebuilds one input
' control per scheme field in the control's wrap panel. GenerateNumber reads the editable fields
' in that order, stores the control list per scheme name in a shared dictionary, and asks the
' document service for a number. When that scheme is shown again, the stored free-text and list
' entries are restored.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Views.Controls
Imports Zalnomex.Common.Views.Windows
Namespace ViewModels
Public Class NumberingSchemeComboboxViewModel
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Pairs each generated control with the scheme field it represents, in the scheme's FieldArray
    ''' order; GenerateNumber relies on that order to build its argument array.
    ''' </summary>
    Public Property SchemeInputControls As New List(Of SchemeInputControl)
    ''' <summary>
    ''' Shared across every instance, so entries survive closing one picker and opening another;
    ''' keyed by scheme name and replaced on each successful GenerateNumber call for that scheme.
    ''' </summary>
    Private Shared Property PreviousSchemeInputControls As New Dictionary(Of String, List(Of SchemeInputControl))
    ''' <summary>
    ''' When False, SetPreviousFieldInputText does nothing, so free-text and list controls keep the
    ''' scheme's own default values.
    ''' </summary>
    Public Property RestorePreviousFieldSelection As Boolean = True
    Public Property SelectVaultNumberingSchemeControl As NumberingSchemeCombobox
    Public Property Schemes As New ObservableCollection(Of NumberingScheme)
    Private Property _selectedScheme As NumberingScheme
    Public Property SelectedScheme As NumberingScheme
        Get
            Return _selectedScheme
        End Get
        Set(value As NumberingScheme)
            _selectedScheme = value
        End Set
    End Property
    Public Property SelectedSchemeName As String
        Get
            ' Null-conditional, so this returns Nothing when no scheme is selected; GenerateNumber
            ' treats that as the prompt-for-a-name case.
            Return SelectedScheme?.Scheme.Name
        End Get
        Set(value As String)
            ' Matches on exact name; an unknown name sets SelectedScheme to Nothing rather than
            ' keeping the previous selection.
            SelectedScheme = Schemes.FirstOrDefault(Function(x) x.Scheme.Name = value)
        End Set
    End Property

    ''' <summary>
    ''' Shared flag that limits the VaultService subscription to the first instance constructed in
    ''' the process.
    ''' </summary>
    Private Shared Property VaultChangedEventHandled As Boolean = False
    Private Sub OnVaultConnectionChanged(sender As Object, e As ConnectionEventArgs, connectionState As VaultConnectionChange)
    End Sub

    Public Sub New(selectVaultNumberingSchemeControl As NumberingSchemeCombobox)
        If Not VaultChangedEventHandled Then
            ' The event is static on VaultService, so without the flag each new view model would
            ' add another subscription.
            AddHandler VaultService.OnVaultConnetionChanged, AddressOf OnVaultConnectionChanged
            VaultChangedEventHandled = True
        End If
        Me.SelectVaultNumberingSchemeControl = selectVaultNumberingSchemeControl
        ' Rebuilding the field controls is driven only by the combobox event; changing
        ' SelectedScheme in code does not by itself rebuild them.
        AddHandler Me.SelectVaultNumberingSchemeControl.NumberingSchemeCombobox.SelectionChanged, AddressOf SelectedSchemeChangedSub
    End Sub

    Public Sub LoadSchemes(entityClassId As String)
        ' Only schemes whose IsAct flag is set are offered; if none remain, Schemes is left
        ' untouched and no default is selected.
        Dim schemes = VaultService.Instance.NumberingSchemes(entityClassId).Where(Function(x) x.IsAct)
        If schemes IsNot Nothing AndAlso schemes.Any() Then
            AddSchemes(schemes)
        End If
    End Sub
    Public Sub LoadPreviousSelection()
        ' Picks the first scheme flagged as default, or Nothing when no scheme carries that flag.
        SelectedScheme = Schemes.FirstOrDefault(Function(x) x.Scheme.IsDflt)
    End Sub
    ''' <summary>
    ''' Appends to Schemes without clearing it, so repeated loads accumulate entries; the default is
    ''' reselected after every call.
    ''' </summary>
    Public Sub AddSchemes(schemes As IEnumerable(Of NumSchm))
        For Each _scheme As NumSchm In schemes
            Me.Schemes.Add(New NumberingScheme(_scheme))
        Next
        LoadPreviousSelection()
    End Sub

    Private Sub SetPreviousFieldInputText(currentScheme As NumSchm,
                                          currentField As NumSchmField,
                                          ByRef currentControl As Control,
                                          defaultText As String)
        ' Nothing happens unless restoring is enabled and this scheme has a stored entry;
        ' otherwise the control keeps the value its caller already set.
        If RestorePreviousFieldSelection AndAlso PreviousSchemeInputControls.ContainsKey(currentScheme.Name) Then
            ' Fields are matched by name within the stored list for the same scheme; a field with
            ' no stored counterpart falls back to defaultText.
            Dim previousInput = PreviousSchemeInputControls(currentScheme.Name).FirstOrDefault(Function(x) x.NumSchemeField.Name = currentField.Name)
            Dim defaultValue = defaultText
            If previousInput IsNot Nothing Then
                Select Case True
                    Case TypeOf previousInput.Control Is TextBox
                        defaultValue = CType(previousInput.Control, TextBox).Text
                    Case TypeOf previousInput.Control Is ComboBox
                        ' Reads the stored combobox's selected code word, so a restored list entry
                        ' carries its code, not its display text.
                        defaultValue = CType(CType(previousInput.Control, ComboBox).SelectedItem, SchemeCodeWord).CodeWord.Code
                End Select

            End If
            Select Case True
                Case TypeOf currentControl Is TextBox
                    CType(currentControl, TextBox).Text = defaultValue
                Case TypeOf currentControl Is ComboBox
                    Dim cmb = CType(currentControl, ComboBox)
                    ' If no item's code equals the value, the current selection is left as it was.
                    For Each item As SchemeCodeWord In cmb.Items
                        If item.CodeWord.Code = defaultValue Then
                            cmb.SelectedItem = item
                            Exit For
                        End If
                    Next
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Uses SelectedScheme rather than the event arguments to decide which fields to build.
    ''' </summary>
    Private Sub SelectedSchemeChangedSub(sender As Object, e As SelectionChangedEventArgs)
        ' Removes only the controls this view model added, so other children of the wrap panel are
        ' left in place.
        SchemeInputControls.ForEach(Sub(c) SelectVaultNumberingSchemeControl.NumberingSchemeInputControlsWrapPanel.Children.Remove(c.Control))
        SchemeInputControls.Clear()
        If SelectedScheme IsNot Nothing Then
            Dim currentScheme = SelectedScheme.Scheme
            Dim emptyMargin = New Thickness(0, 0, 0, 0)
            Dim emptyPadding = New Thickness(1)
            ' Each case adds the control to the panel and records it in SchemeInputControls,
            ' keeping both in field order.
            For Each field As NumSchmField In SelectedScheme.Scheme.FieldArray
                Select Case (field.FieldTyp)
                    Case FieldType.Autogenerated
                        'Create a property based on the length specified
                        Dim automaticPropertyInput As New TextBox
                        Dim automaticDefaultText = String.Empty
                        Dim autoField = CType(field, AutogenField)
                        ' Shows one placeholder character per generated digit; for example, Len 4
                        ' gives "####". The box is read-only because the server fills this part.
                        For i As Integer = 1 To autoField.Len
                            automaticDefaultText &= "#"
                        Next
                        automaticPropertyInput.Text = automaticDefaultText
                        automaticPropertyInput.IsReadOnly = True
                        automaticPropertyInput.Margin = emptyMargin
                        automaticPropertyInput.Padding = emptyPadding

                        SelectVaultNumberingSchemeControl.NumberingSchemeInputControlsWrapPanel.Children.Add(automaticPropertyInput)
                        SchemeInputControls.Add(New SchemeInputControl(automaticPropertyInput, field))
                    Case FieldType.FreeText
                        'Create a TEXTBOX with max length equal to this field
                        Dim freeTextProperty As New TextBox
                        Dim freeTextDefaultText = String.Empty
                        Dim freeTextField = CType(field, FreeTxtField)
                        For i As Integer = 1 To freeTextField.MaxLen
                            freeTextDefaultText &= "A"
                        Next
                        freeTextProperty.Text = freeTextField.DfltVal
                        ' MaxLength keeps typed input within the field's maximum length; DfltVal
                        ' is shown first and then possibly replaced by the stored entry.
                        freeTextProperty.MaxLength = freeTextField.MaxLen
                        freeTextProperty.Margin = emptyMargin
                        freeTextProperty.Padding = emptyPadding
                        SelectVaultNumberingSchemeControl.NumberingSchemeInputControlsWrapPanel.Children.Add(freeTextProperty)
                        ' Runs after the control is created and given its default, so a restored
                        ' value overrides DfltVal only when history exists.
                        SetPreviousFieldInputText(currentScheme, field, freeTextProperty, freeTextField.DfltVal)
                        SchemeInputControls.Add(New SchemeInputControl(freeTextProperty, field))
                    Case FieldType.FixedText
                        ' Create a READONLY TEXTBOX with fixed value
                        Dim fixedTextField As FixedTxtField = CType(field, FixedTxtField)
                        Dim fixedTextProperty As New TextBox
                        fixedTextProperty.Text = fixedTextField.FixedTxtVal
                        fixedTextProperty.IsReadOnly = True
                        fixedTextProperty.Margin = emptyMargin
                        fixedTextProperty.Padding = emptyPadding
                        SelectVaultNumberingSchemeControl.NumberingSchemeInputControlsWrapPanel.Children.Add(fixedTextProperty)
                        SchemeInputControls.Add(New SchemeInputControl(fixedTextProperty, field))
                    Case FieldType.Delimiter
                        'Create a READONLY TEXTBOX with the delimiter
                        Dim delimeterField As DelimField = CType(field, DelimField)
                        Dim delimeterProperty As New TextBox
                        delimeterProperty.Text = delimeterField.DelimVal
                        delimeterProperty.IsReadOnly = True
                        delimeterProperty.Margin = emptyMargin
                        delimeterProperty.Padding = emptyPadding
                        SelectVaultNumberingSchemeControl.NumberingSchemeInputControlsWrapPanel.Children.Add(delimeterProperty)
                        SchemeInputControls.Add(New SchemeInputControl(delimeterProperty, field))
                    Case FieldType.WorkgroupLabel
                        ' Create a READONLY TEXTBOX with the label
                        Dim labelField As WkgrpLabelField = CType(field, WkgrpLabelField)
                        Dim labelProperty As New TextBox
                        labelProperty.Text = labelField.Val
                        labelProperty.IsReadOnly = True
                        labelProperty.Margin = emptyMargin
                        labelProperty.Padding = emptyPadding
                        SelectVaultNumberingSchemeControl.NumberingSchemeInputControlsWrapPanel.Children.Add(labelProperty)
                        SchemeInputControls.Add(New SchemeInputControl(labelProperty, field))
                    Case FieldType.Complex
                        ' Create a READONLY TEXTBOX with the calculated value
                        Dim complexSchemeField As ComplexField = CType(field, ComplexField)
                        Dim complexProperty As New TextBox
                        complexProperty.Text = complexSchemeField.ComplexVal
                        complexProperty.IsReadOnly = True
                        complexProperty.Margin = emptyMargin
                        complexProperty.Padding = emptyPadding
                        SelectVaultNumberingSchemeControl.NumberingSchemeInputControlsWrapPanel.Children.Add(complexProperty)
                        SchemeInputControls.Add(New SchemeInputControl(complexProperty, field))
                    Case FieldType.PredefinedList
                        'Create a COMBOBOX with the possible values
                        Dim listField As PredefListField = CType(field, PredefListField)
                        Dim codewords = (From v As CodeWord In listField.CodeArray Select New SchemeCodeWord(v)).ToArray()
                        ' Text is set first, but the loop below selects the list item whose code
                        ' equals DfltVal when one exists; with no match, SelectedIndex stays at
                        ' -1.
                        Dim listProperty As New ComboBox With {.Text = listField.DfltVal, .Margin = emptyMargin}
                        codewords.ToList().ForEach(Sub(x) listProperty.Items.Add(x))
                        For i As Integer = 0 To codewords.Count() - 1
                            If codewords(i).CodeWord.Code = listField.DfltVal Then
                                listProperty.SelectedIndex = i
                                Exit For
                            End If
                        Next
                        SelectVaultNumberingSchemeControl.NumberingSchemeInputControlsWrapPanel.Children.Add(listProperty)
                        ' Restores the previously chosen code word for this scheme, if one was
                        ' stored, after the default selection above.
                        SetPreviousFieldInputText(currentScheme, field, listProperty, listField.DfltVal)
                        SchemeInputControls.Add(New SchemeInputControl(listProperty, field))
                End Select
            Next

        End If
    End Sub
    ''' <summary>
    ''' Needs a prior selection-change rebuild so that SchemeInputControls matches SelectedScheme;
    ''' only "FILE" is handled, and any other class id throws.
    ''' </summary>
    Public Function GenerateNumber(entityClassId As String) As String
        If Not String.IsNullOrWhiteSpace(SelectedSchemeName) Then
            Dim props As New List(Of String)
            ' Only free-text and predefined-list fields contribute values; read-only parts are
            ' built server-side from the scheme. Example: fields PRJ, -, free text "ABC", list
            ' code "X" give props {"ABC", "X"}.
            For Each input As SchemeInputControl In SchemeInputControls
                Select Case input.NumSchemeField.FieldTyp
                    Case FieldType.FreeText
                        Dim freeTextInput = CType(input.Control, TextBox)
                        props.Add(freeTextInput.Text)
                    Case FieldType.PredefinedList
                        Dim comboInput = CType(input.Control, ComboBox)
                        Dim selectedItem As SchemeCodeWord = comboInput.SelectedItem
                        Dim item As String = selectedItem.CodeWord.Code
                        props.Add(item)
                End Select
            Next
            ' Removing first lets Add succeed, since Dictionary.Add throws on an existing key.
            If PreviousSchemeInputControls.ContainsKey(SelectedSchemeName) Then
                PreviousSchemeInputControls.Remove(SelectedSchemeName)
            End If
            ' A copy of the list is stored under the scheme name, and SetPreviousFieldInputText
            ' reads it back by field name when that scheme is shown again.
            PreviousSchemeInputControls.Add(SelectedSchemeName, New List(Of SchemeInputControl)(SchemeInputControls))
            Select Case entityClassId
                Case "FILE"
                    ' An empty props list is sent as Nothing instead of a zero-length array.
                    Dim number = VaultService.Instance.Connection.WebServiceManager.DocumentService.GenerateFileNumber(SelectedScheme.Scheme.SchmID, If(props.Any, props.ToArray(), Nothing))
                    Return number
                Case Else
                    Throw New Exception($"Entityclassid not implemented: {entityClassId}")
            End Select
        Else

            ' With no scheme selected, the user is asked for a name instead; cancelling returns an
            ' empty string rather than throwing.
            Dim nameWindow = New GetStringFromUserWindow("Enter name")
            nameWindow.ShowDialog()
            If nameWindow.ViewModel.DialogResult <> DialogResult.OK Then
                Return String.Empty
            End If
            Return nameWindow.ViewModel.SelectedName

        End If
    End Function


    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
End Class
End Namespace
