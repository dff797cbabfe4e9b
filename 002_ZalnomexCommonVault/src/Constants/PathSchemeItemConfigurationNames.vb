' Holds five path scheme item configuration names, each followed by a matching display name
' constant.
Namespace Constants
Public Class PathSchemeItemConfigurationNames
    Public Const PathSchemeItemBase As String = "PathSchemeItemBase"
    ''' <summary>
    ''' The display-name values are readable text with spaces and lower case, distinct from the
    ''' identifier-style names, so the two sets of constants are not interchangeable.
    ''' </summary>
    Public Const PathSchemeItemBaseDisplayName As String = "Scheme item base"
    Public Const PathSchemeItemStatic As String = "PathSchemeItemStatic"
    Public Const PathSchemeItemStaticDisplayName As String = "Static"
    Public Const PathSchemeItemStringReplacer As String = "PathSchemeItemStringReplacer"
    Public Const PathSchemeItemStringReplacerDisplayName As String = "String replacer"
    Public Const PathSchemeItemPropertyVault As String = "PathSchemeItemPropertyVault"
    Public Const PathSchemeItemPropertyVaultDisplayName As String = "Vault property"
    Public Const PathSchemeItemVariable As String = "PathSchemeItemVariable"
    Public Const PathSchemeItemVariableDisplayName As String = "Variable"
End Class
End Namespace
