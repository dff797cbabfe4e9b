Namespace Enums

    ''' <summary>
    ''' Answer of a dialog. OK is 0, so any non-zero answer means "not confirmed". Okay and Yes are
    ''' other names of OK: every caller treats them as the confirmed answer.
    ''' </summary>
    Public Enum DialogResult
        OK = 0
        Okay = OK
        Yes = OK
        Cancel = 1
        Skip = 2
        Unset = 3
    End Enum

    ''' <summary>
    ''' Rule for the text a property control accepts and the type the text is converted to.
    ''' Number and FloatNumber are the same rule (a decimal number), as are WholeNumber and
    ''' IntegerNumber (a whole number); None and Default leave the text as it is.
    ''' </summary>
    Public Enum InputValidationRule
        None = 0
        [Default] = None
        EmptyAllowed = 1
        Number = 2
        FloatNumber = Number
        WholeNumber = 3
        IntegerNumber = WholeNumber
        [Date] = 4
        YesNo = 5
    End Enum

    Public Enum BeforeOrAfter
        Before = 0
        After = 1
    End Enum

    ''' <summary>
    ''' How a list of conditions is met: every condition, or at least one. AllMet and AnyMet are
    ''' other names of All and Any.
    ''' </summary>
    Public Enum AllOrAny
        All = 0
        AllMet = All
        Any = 1
        AnyMet = [Any]
    End Enum

    ''' <summary>
    ''' Include keeps only the listed extensions, Exclude drops them, All takes every file.
    ''' </summary>
    Public Enum IncludeOrExclude
        Include = 0
        Exclude = 1
        All = 2
    End Enum

    ''' <summary>
    ''' Size of a shell icon; the value is the flag the shell takes for that size.
    ''' </summary>
    Public Enum ShellIconSize
        SmallIcon = 1
    End Enum

    Public Enum ProcessState
        StartEnd = 0
        Err = 1
    End Enum

    ''' <summary>
    ''' Kind of save a document went through.
    ''' </summary>
    Public Enum SaveType
        Save = 0
        SaveAs = 1
        SaveCopyAs = 2
        [New] = 3
    End Enum

    ''' <summary>
    ''' Program a server call came from. Undefined means "not worked out yet"; Other means none of
    ''' the known programs.
    ''' </summary>
    Public Enum ExecutingAssembly
        Undefined = 0
        VaultExplorer = 1
        JobProcessor = 2
        Inventor = 3
        Autocad = 4
        Other = 5
    End Enum

    ''' <summary>
    ''' What is put on the clipboard with the file list.
    ''' </summary>
    Public Enum AddToClipboard
        Copy = 0
    End Enum

End Namespace
