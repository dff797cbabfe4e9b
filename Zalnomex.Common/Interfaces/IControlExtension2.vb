Namespace Interfaces
    ''' <summary>
    ''' A property control that writes its edited value back to its source on CommitValue.
    ''' </summary>
    Public Interface IControlExtension2
        Sub CommitValue()
    End Interface
End Namespace
