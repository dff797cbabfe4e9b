Imports Zalnomex.Common.Interfaces

Namespace Interfaces
    ''' <summary>
    ''' An Inventor property control: writes its edited value back to the document on CommitValue, so
    ''' InventorService.CommitValues can commit any list of them.
    ''' </summary>
    Public Interface IInventorControlExtension2
        Inherits IControlExtension2
    End Interface
End Namespace
