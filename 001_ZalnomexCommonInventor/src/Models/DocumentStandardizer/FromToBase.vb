' Settings types for document standardizing. ChangeProperty is a flat set of delete, create, move
' and copy property instructions, each with its own overwrite flag. FromToBase supplies From and
' To names, which the title, border, parts list and property sync classes extend with their own
' options.
Namespace Models.DocumentStandardizer

    Public Class ChangeProperty
        Public Delete As String = String.Empty
        Public Create As String = String.Empty
        Public CreateDefaultValue As String = String.Empty
        Public CreateOverwriteExistingValue As Boolean = False
        Public MoveSource As String = String.Empty
        Public MoveTarget As String = String.Empty
        Public MoveOverwriteExistingValue As Boolean = False
        Public CopySource As String = String.Empty
        Public CopyTarget As String = String.Empty
        Public CopyOverwriteExistingValue As Boolean = False
    End Class

    Public Class FromToBase
        Public Property From() As String = String.Empty

        Public Property [To]() As String = String.Empty
    End Class

    Public Class ChangeTitle
        Inherits FromToBase
        ''' <summary>
        ''' Defaults to False, so an existing title is kept unless this is set.
        ''' </summary>
        Public OverWriteExisting As Boolean = False
    End Class

    Public Class ChangeBorder
        Inherits FromToBase
        ''' <summary>
        ''' Assigning Nothing to an enum field stores its zero value, not a null, so these fields
        ''' can't show that no value was chosen.
        ''' </summary>
        Public SheetSize As Global.Inventor.DrawingSheetSizeEnum = Nothing
        Public SheetOrientation As Global.Inventor.PageOrientationTypeEnum = Nothing
        Public OverWriteExisting As Boolean = False
    End Class

    Public Class ChangePartsList
        Inherits FromToBase
    End Class


    Public Class PropertySyncScheme
        Inherits FromToBase
        ''' <summary>
        ''' By default, values sync from model to drawing and overwrite current values, but missing
        ''' properties are not created.
        ''' </summary>
        Public Property [Type]() As Enums.DocumentStandardizer.PropertySyncType = Enums.DocumentStandardizer.PropertySyncType.ModelToDrawing

        Public Property CreateIfMissing() As Boolean = False

        Public Property OverWriteCurrentValue() As Boolean = True
    End Class

End Namespace
