' Pairs of names for each naming scheme item kind. One is a key identical to its member name, and
' the other is a DisplayName constant holding a short readable label.
Namespace Constants
    Public Class NamingSchemeItemConfigurationNames
        Public Const NamingSchemeItemBase As String = "NamingSchemeItemBase"
        ''' <summary>
        ''' The base label is "Scheme item base", which drops the leading "Naming" of its key.
        ''' </summary>
        Public Const NamingSchemeItemBaseDisplayName As String = "Scheme item base"


        Public Const NamingSchemeItemStatic As String = "NamingSchemeItemStatic"
        Public Const NamingSchemeItemStaticDisplayName As String = "Static"

        ''' <summary>
        ''' Keys and labels do not share wording: NamingSchemeItemPropertyVault is labeled "Vault
        ''' property". A lookup by label must therefore use the DisplayName constant, never the key.
        ''' </summary>
        Public Const NamingSchemeItemPropertyVault As String = "NamingSchemeItemPropertyVault"
        Public Const NamingSchemeItemPropertyVaultDisplayName As String = "Vault property"

        ''' <summary>
        ''' The parent item variant extends both strings of the plain Vault property pair, giving
        ''' "Vault property parent item".
        ''' </summary>
        Public Const NamingSchemeItemPropertyVaultParentItem As String = "NamingSchemeItemPropertyVaultParentItem"
        Public Const NamingSchemeItemPropertyVaultParentItemDisplayName As String = "Vault property parent item"

        Public Const NamingSchemeItemParentName As String = "NamingSchemeItemParentName"
        Public Const NamingSchemeItemParentNameDisplayName As String = "Parent name"

        ''' <summary>
        ''' Every label capitalizes only its first word, as in "Model state name", so case-sensitive
        ''' matching must keep that form.
        ''' </summary>
        Public Const NamingSchemeItemModelStateName As String = "NamingSchemeItemModelStateName"
        Public Const NamingSchemeItemModelStateNameDisplayName As String = "Model state name"

        Public Const NamingSchemeItemParentExtension As String = "NamingSchemeItemParentExtension"
        Public Const NamingSchemeItemParentExtensionDisplayName As String = "Parent extension"

        Public Const NamingSchemeItemAttachmentName As String = "NamingSchemeItemAttachmentName"
        Public Const NamingSchemeItemAttachmentNameDisplayName As String = "Attachment name"

        Public Const NamingSchemeItemAttachmentExtension As String = "NamingSchemeItemAttachmentExtension"
        Public Const NamingSchemeItemAttachmentExtensionDisplayName As String = "Attachment extension"


        ''' <summary>
        ''' The label is the single word "Variable", shorter than its key.
        ''' </summary>
        Public Const NamingSchemeItemVariable As String = "NamingSchemeItemVariable"
        Public Const NamingSchemeItemVariableDisplayName As String = "Variable"


    End Class

End Namespace
