Namespace Models
    ''' <summary>
    ''' A template document offered by a templates combobox.
    ''' </summary>
    Public Interface ITemplate
    End Interface
End Namespace
