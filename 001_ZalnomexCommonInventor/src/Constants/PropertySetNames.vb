' Lists property set names, each followed by a companion Id constant that holds a braced
' GUID-format string.
Namespace Constants

    Public Class PropertySetNames

        Public Const ContentCenter As String = "ContentCenter"
        ''' <summary>
        ''' Keep letter case and braces exactly as written, because callers receive these strings as
        ''' they are. As Const members, the values are inlined into callers at compile time.
        ''' </summary>
        Public Const ContentCenterId As String = "{0CDC8A43-1649-4550-ADB9-B9F826A0CE0C}"
        Public Const ContentLibraryComponentProperties As String = "Content Library Component Properties"
        Public Const ContentLibraryComponentPropertiesId As String = "{B9600981-DEE8-4547-8D7C-E525B3A1727A}"
        Public Const DesignTrackingProperties As String = "Design Tracking Properties"
        Public Const DesignTrackingPropertiesId As String = "{32853F0F-3444-11D1-9E93-0060B03C1CA6}"
        Public Const DocumentSummaryInformation As String = "Document Summary Information"
        Public Const DocumentSummaryInformationId As String = "{D5CDD502-2E9C-101B-9397-08002B2CF9AE}"
        Public Const SummaryInformation As String = "Summary Information"
        Public Const SummaryInformationId As String = "{F29F85E0-4FF9-1068-AB91-08002B27B3D9}"
        Public Const UserDefinedProperties As String = "User Defined Properties"
        Public Const UserDefinedPropertiesId As String = "{D5CDD505-2E9C-101B-9397-08002B2CF9AE}"

    End Class

End Namespace
