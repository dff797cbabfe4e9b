Namespace Enums
    ''' <summary>
    ''' The kinds of selection a command is offered for; ToSelectionTypeId gives the explorer's id.
    ''' </summary>
    Public Enum SelectionType
        File = 0
        Item = 1
    End Enum
End Namespace
