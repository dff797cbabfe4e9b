' Declares the enumerations shared across the vault library: option sets for attach and detach,
' attachment file types, filter conditions, export and plot settings, providers, sorting,
' connection changes and rule logging. The types hold no logic. Every member has an explicit
' integer value, and several sets start above zero or skip numbers, so casts and comparisons work
' with those values rather than with declaration order.
Namespace Enums

    Public Enum AttachDetach
        Attach = 0
        Detach = 1
    End Enum

    ''' <summary>
    ''' Member names are lowercase, so ToString on a value gives the lowercase name, for example pdf
    ''' for 0.
    ''' </summary>
    Public Enum AttachmentType
        pdf = 0
        dwf = 1
        dwfx = 2
        dwg = 3
        dxf = 4
        stp = 5
        igs = 6
        sat = 7
        jt = 8
        jpg = 9
        gif = 10
        bmp = 11
        png = 12
        bom = 13
        x_t = 14
        x_b = 15
        xlsx = 16
        xls = 17
        txt = 18
        xml = 19
        rfa = 20
        ifc = 21
        adsk = 22
        obj = 23
        stl = 24
        fbx = 25
        zip = 26
    End Enum

    Public Enum Condition
        Contains = 0
        DoesNotContain = 1
        IsEmpty = 2
        IsNotEmpty = 3
        ''' <summary>
        ''' Is and IsNot are Visual Basic keywords, so these members are bracketed where they are
        ''' declared.
        ''' </summary>
        [Is] = 4
        [IsNot] = 5
        GreaterThan = 6
        LessThan = 7
        StartsWith = 8
        DoesNotStartWith = 9
        EndsWith = 10
        DoesNotEndWith = 11
    End Enum

    ''' <summary>
    ''' No member has the value 0, so an uninitialized DwgVersion holds 0, which matches no named
    ''' member and fails Enum.IsDefined.
    ''' </summary>
    Public Enum DwgVersion
        Acad2000 = 23
        Acad2004 = 25
        Acad2007 = 27
        Acad2010 = 29
        Acad2013 = 31
        Acad2018 = 32
    End Enum

    Public Enum ExportFileStructure
        OneFile = 0
        OneFilePerPartInstance = 1
    End Enum

    ''' <summary>
    ''' Numbering starts at 1, so the default value 0 is not a named unit.
    ''' </summary>
    Public Enum ExportUnits
        SourceUnit = 1
        Inch = 2
        Foot = 3
        Centimeter = 4
        Millimeter = 5
        Meter = 6
        Micron = 7
    End Enum

    Public Enum FilePathValidator
        StartsWith = 0
        Contains = 1
    End Enum

    Public Enum ImageFormat
        bmp = 0
        png = 1
        jpg = 2
        gif = 3
    End Enum

    Public Enum ItemFileSynchronizationDirection
        ItemToFile = 0
        FileToItem = 1
    End Enum

    Public Enum JobPurgeAction
        Resubmit = 0
        Delete = 1
    End Enum

    Public Enum JtExportBredType
        XTBrep = 0
        JTBrep = 1
    End Enum

    Public Enum JtExportOutput
        BrepAndFacets = 0
        BrepOnly = 1
        FacetsOnly = 2
    End Enum

    Public Enum NamingSchemeItemVariableType
        CurrentDateShort = 0
        CurrentDateLong = 1
    End Enum

    Public Enum OutputFileType
        Binary = 0
        Ascii = 1
    End Enum

    ''' <summary>
    ''' This is a separate type from NamingSchemeItemVariableType, although its members and values
    ''' are the same, for example CurrentDateLong is 1 in both.
    ''' </summary>
    Public Enum PathSchemeItemVariableType
        CurrentDateShort = 0
        CurrentDateLong = 1
    End Enum

    Public Enum PlotRotation
        ac0degrees = 0
        ac90degrees = 1
        ac180degrees = 2
        ac270degrees = 3
    End Enum

    Public Enum PrintRange
        Extents = 0
        Limits = 1
        Selection = 2
    End Enum

    ''' <summary>
    ''' The default value 0 is Autocad, not NoSet, so a field that is never assigned reads as
    ''' Autocad.
    ''' </summary>
    Public Enum Provider
        Autocad = 0
        Inventor = 1
        Office = 2
        Uknown = 3
        NoSet = 4
    End Enum

    ''' <summary>
    ''' Only 3 and 4 are named, so the default value 0 matches neither member.
    ''' </summary>
    Public Enum Resolution
        Custom = 3
        Brep = 4
    End Enum

    Public Enum ScaleMode
        BestFit = 0
        FullScale = 1
        Custom = 2
    End Enum

    Public Enum Sidebar
        Data = 0
        DataAndThumb = 1
        None = 2
    End Enum

    ''' <summary>
    ''' Descending is 0, so a SortOrder that is never assigned means descending.
    ''' </summary>
    Public Enum SortOrder
        Descending = 0
        Ascending = 1
    End Enum

    Public Enum StepExportApplicationProtocols
        eAP203 = 2
        eAP214IS = 4
        eAP242 = 5
    End Enum

    Public Enum VaultConnectionChange
        LogIn = 0
        LogOut = 1
    End Enum

    Public Enum iLogicInternalRuleOption
        Active = 0
        All = 1
        Named = 2
        None = 3
    End Enum

    ''' <summary>
    ''' Trace through Fatal are numbered upward from 1. Default is 7 and comes after Fatal, so a
    ''' numeric comparison places it above Fatal.
    ''' </summary>
    Public Enum iLogicLogLevel
        None = 0
        Trace = 1
        Debug = 2
        Info = 3
        Warn = 4
        [Error] = 5
        Fatal = 6
        [Default] = 7
    End Enum

End Namespace
