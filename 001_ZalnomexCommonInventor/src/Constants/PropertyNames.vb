' Holds the exact name strings for individual document properties, so callers share one spelling
' instead of repeating literals. Each member is a Const String, so its value is copied into every
' calling assembly at compile time, and a changed value only reaches callers after they are
' rebuilt.
Namespace Constants

    Public Class PropertyNames

        ''' <summary>
        ''' Values must be matched exactly, spacing and case included. IsCustomPart, FamilyId and
        ''' MemberId have no spaces, while Family Revision does. A value cannot be rebuilt from its
        ''' constant name by inserting spaces.
        ''' </summary>
        Public Const IsCustomPart As String = "IsCustomPart"
        Public Const Family As String = "Family"
        Public Const FamilyId As String = "FamilyId"
        Public Const FamilyRevision As String = "Family Revision"
        Public Const FamilyRevisionTime As String = "Family Revision Time"
        Public Const FamilyFolder As String = "Family Folder"
        Public Const MemberId As String = "MemberId"
        ''' <summary>
        ''' Note the capital N in FileName; this value is shaped differently from the nearby
        ''' MemberId.
        ''' </summary>
        Public Const MemberFileName As String = "Member FileName"
        Public Const Appearance As String = "Appearance"
        Public Const CreationTime As String = "Creation Time"
        Public Const PartNumber As String = "Part Number"
        Public Const Project As String = "Project"
        Public Const CostCenter As String = "Cost Center"
        Public Const CheckedBy As String = "Checked By"
        Public Const DateChecked As String = "Date Checked"
        Public Const EngrApprovedBy As String = "Engr Approved By"
        Public Const EngrDateApproved As String = "Engr Date Approved"
        Public Const UserStatus As String = "User Status"
        Public Const Material As String = "Material"
        Public Const PartPropertyRevisionId As String = "Part Property Revision Id"
        Public Const CatalogWebLink As String = "Catalog Web Link"
        Public Const PartIcon As String = "Part Icon"
        Public Const Description As String = "Description"
        Public Const Vendor As String = "Vendor"
        ''' <summary>
        ''' DocumentSubType and DocumentSubTypeName are separate names, and the first is a prefix of
        ''' the second, so prefix or contains matching over these strings would catch both.
        ''' </summary>
        Public Const DocumentSubType As String = "Document SubType"
        Public Const DocumentSubTypeName As String = "Document SubType Name"
        Public Const ProxyRefreshDate As String = "Proxy Refresh Date"
        Public Const MfgApprovedBy As String = "Mfg Approved By"
        Public Const MfgDateApproved As String = "Mfg Date Approved"
        Public Const Cost As String = "Cost"
        Public Const Standard As String = "Standard"
        Public Const DesignStatus As String = "Design Status"
        Public Const Designer As String = "Designer"
        Public Const Engineer As String = "Engineer"
        Public Const Authority As String = "Authority"
        Public Const ParameterizedTemplate As String = "Parameterized Template"
        Public Const TemplateRow As String = "Template Row"
        Public Const ExternalPropertyRevisionId As String = "External Property Revision Id"
        Public Const StandardRevision As String = "Standard Revision"
        Public Const Manufacturer As String = "Manufacturer"
        Public Const StandardsOrganization As String = "Standards Organization"
        Public Const Language As String = "Language"
        Public Const DeferUpdates As String = "Defer Updates"
        Public Const SizeDesignation As String = "Size Designation"
        Public Const Categories As String = "Categories"
        Public Const StockNumber As String = "Stock Number"
        Public Const WeldMaterial As String = "Weld Material"
        Public Const Mass As String = "Mass"
        ''' <summary>
        ''' SurfaceArea is written as a single word, while Valid MassProps below keeps a space
        ''' before MassProps; copy each value exactly as given.
        ''' </summary>
        Public Const SurfaceArea As String = "SurfaceArea"
        Public Const Volume As String = "Volume"
        Public Const Density As String = "Density"
        Public Const ValidMassProps As String = "Valid MassProps"
        ''' <summary>
        ''' The Flat Pattern and Sheet Metal entries come as matching Width, Length and Area triples
        ''' with different prefixes, so choose the constant by its prefix and not only by its
        ''' suffix.
        ''' </summary>
        Public Const FlatPatternWidth As String = "Flat Pattern Width"
        Public Const FlatPatternLength As String = "Flat Pattern Length"
        Public Const FlatPatternArea As String = "Flat Pattern Area"
        Public Const SheetMetalRule As String = "Sheet Metal Rule"
        Public Const LastUpdatedWith As String = "Last Updated With"
        Public Const SheetMetalWidth As String = "Sheet Metal Width"
        Public Const SheetMetalLength As String = "Sheet Metal Length"
        Public Const SheetMetalArea As String = "Sheet Metal Area"
        Public Const MaterialIdentifier As String = "Material Identifier"
        Public Const FlatPatternDeferUpdate As String = "Flat Pattern Defer Update"
        ''' <summary>
        ''' Category and Categories, the latter declared earlier, are two different names that
        ''' differ only by the plural ending.
        ''' </summary>
        Public Const Category As String = "Category"
        Public Const Manager As String = "Manager"
        Public Const Company As String = "Company"
        ''' <summary>
        ''' Title, Subject, Author, Keywords and Comments need no mapping, since each value equals
        ''' its member name exactly.
        ''' </summary>
        Public Const Title As String = "Title"
        Public Const Subject As String = "Subject"
        Public Const Author As String = "Author"
        Public Const Keywords As String = "Keywords"
        Public Const Comments As String = "Comments"
        Public Const LastSavedBy As String = "Last Saved By"
        Public Const RevisionNumber As String = "Revision Number"
        Public Const Thumbnail As String = "Thumbnail"

    End Class

End Namespace
