' Holds translator add-in identifiers as brace-wrapped, uppercase GUID strings rather than Guid
' values. Code comparing them as text depends on the braces and the casing, while Guid.Parse reads
' them regardless of case. Blank lines split the list into two blocks, and the order has no effect
' on any value.
Namespace Constants
    Public Class InventorTranslatorAddInIds
        ''' <summary>
        ''' Dwf, Pdf and Dwfx differ only in the eighth hex digit (5, 6, 7), so a single mistyped
        ''' digit turns one identifier into another without any error.
        ''' </summary>
        Public Const Dwf As String = "{0AC6FD95-2F4D-42CE-8BE0-8AEA580399E4}"
        Public Const Pdf As String = "{0AC6FD96-2F4D-42CE-8BE0-8AEA580399E4}"
        Public Const Pdf3d As String = "{3EE52B28-D6E0-4EA4-8AA6-C2A266DEBB88}"
        Public Const Dwfx As String = "{0AC6FD97-2F4D-42CE-8BE0-8AEA580399E4}"
        Public Const Jt As String = "{16625A0E-F58C-4488-A969-E7EC4F99CACD}"
        Public Const Idrop As String = "{21DB88B0-BFBF-11D4-8DE6-0010B541CAA8}"
        Public Const CatiaV5PartExport As String = "{2FEE4AE5-36D3-4392-89C7-58A9CD14D305}"
        Public Const SolidWorks As String = "{402BE503-725D-41CB-B746-D557AB83BAF1}"
        Public Const ProEngineer As String = "{46D96B7A-CF8A-49C9-8703-2F40CFBDF547}"
        Public Const Stl As String = "{533E9A98-FC3B-11D4-8E7E-0010B541CD80}"
        Public Const ProEngineerGranite As String = "{66CB2667-73AD-401C-A531-64EC701825A1}"
        Public Const Idf As String = "{6C5BBC04-5D6F-4353-94B1-060CD6554444}"
        Public Const Sat As String = "{89162634-02B6-11D5-8E80-0010B541CD80}"
        Public Const CatiaV5ProductExport As String = "{8A88FC01-0C32-4B3E-BE12-DDC8DF6FFF18}"
        Public Const ProEngineerNeutral As String = "{8CEC09E3-D638-4E8F-A6E1-0D1E1A5FC8E3}"
        Public Const CatiaV5Import As String = "{8D1717FA-EB24-473C-8B0F-0F810C4FC5A8}"
        Public Const ParasolidText As String = "{8F9D3571-3CB8-42F7-8AFF-2DB2779C8465}"
        Public Const Stp As String = "{90AF7F40-0C01-11D5-8E83-0010B541CD80}"
        Public Const Iges As String = "{90AF7F44-0C01-11D5-8E83-0010B541CD80}"
        Public Const UgsNx As String = "{93D506C4-8355-4E28-9C4E-C2B5F1EDC6AE}"
        Public Const ContentCenterItemTranslator As String = "{A547F528-D239-475F-8FC6-8F97C4DB6746}"
        Public Const ParasolidBinary As String = "{A8F8F8E5-BBAB-4F74-8B1B-AC011251F8AC}"
        Public Const DragNDropInteroperability As String = "{B95D705C-E915-4A5B-A498-E73AC98923A2}"
        ''' <summary>
        ''' Dwg and Dxf differ in one digit, as do Stp and Iges above. Stl, Sat, Stp, Iges, Dwg and
        ''' Dxf all end in the same twelve digits, so the last group alone does not pick out one
        ''' entry.
        ''' </summary>
        Public Const Dwg As String = "{C24E3AC2-122E-11D5-8E91-0010B541CD80}"
        Public Const Dxf As String = "{C24E3AC4-122E-11D5-8E91-0010B541CD80}"
        Public Const AliasTranslator As String = "{DC5CD10A-F6D1-4CA3-A6E3-42A6D646B03E}"

        ''' <summary>
        ''' The second block keeps the same brace-wrapped uppercase form; iLogic keeps a lowercase
        ''' first letter in its identifier, as in the class iLogicRuleArgumentKeys.
        ''' </summary>
        Public Const Tuff As String = "{3260333F-3B0D-4812-9274-E94E14A77A16}"
        Public Const FcadTransServer As String = "{BE52A5E7-58D8-4E3C-A887-06A4C8F29568}"
        Public Const Smt As String = "{B4ECC5EB-9507-46E5-87FB-EBB9479CE1DF}"
        Public Const Svf As String = "{C200B99B-B7DD-4114-A5E9-6557AB5ED8EC}"
        Public Const AtfXml As String = "{17BEFC07-D397-4CB2-B349-02A6DDA25623}"
        Public Const Rhino As String = "{2CB23BF0-E2AC-4B32-B0A1-1CC292AF6623}"
        Public Const Obj As String = "{F539FB09-FC01-4260-A429-1818B14D6BAC}"
        Public Const iLogic As String = "{3BDD8D79-2179-4B11-8A5A-257B1C0263AC}"
    End Class
End Namespace
