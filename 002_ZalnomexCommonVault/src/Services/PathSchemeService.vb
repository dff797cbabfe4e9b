' Builds a folder path string by walking a path scheme's items in order, appending static text,
' culture-formatted dates and Vault property values of a parent entity. String-replacer items
' rewrite everything assembled before them. The entity overload fetches the property values from
' the Vault property service and passes them to the list overload, which does the concatenation.
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Utils

Namespace Services
    Public Class PathSchemeService
        Public Shared Function GetPathByPathScheme(scheme As PathSchemeBase, parentEntity As IEntity) As String
            Dim parentPropertyValues = Enumerable.Empty(Of PropInst)
            ' A null parent leaves the list empty, so property items then add nothing.
            If Not parentEntity Is Nothing Then parentPropertyValues = VaultService.Instance.Connection.WebServiceManager.PropertyService.GetProperties(parentEntity.EntityClass.ServerId, parentEntity.EntityIterationId.ToSingleArray, VaultService.Instance(parentEntity.EntityClass.ServerId).ToIds)
            Return GetPathByPathScheme(scheme, parentPropertyValues)
        End Function

        ''' <summary>
        ''' Get path by path scheme
        ''' </summary>
        ''' <param name="scheme">Path scheme</param>
        ''' <param name="parentPropertyValues">Parent entity property values</param>
        ''' <returns>Full path from path scheme</returns>
        Public Shared Function GetPathByPathScheme(scheme As PathSchemeBase, parentPropertyValues As IEnumerable(Of PropInst)) As String

            Dim _retVal As String = String.Empty

            For Each _schemeItem In scheme.SchemeItems
                Select Case True
                    Case TypeOf _schemeItem Is PathSchemeItemVariable
                        Select Case DirectCast(_schemeItem, PathSchemeItemVariable).VariableType
                            Case PathSchemeItemVariableType.CurrentDateShort
                                ' Date text follows the current culture's format, so the same
                                ' scheme can give different paths on differently configured
                                ' machines.
                                _retVal &= Date.Now.ToShortDateString()
                            Case PathSchemeItemVariableType.CurrentDateLong
                                _retVal &= Date.Now.ToLongDateString()
                            Case Else
                        End Select

                    Case TypeOf _schemeItem Is PathSchemeItemStatic
                        _retVal &= DirectCast(_schemeItem, PathSchemeItemStatic).StaticText

                    Case TypeOf _schemeItem Is PathSchemeItemStringReplacer
                        With DirectCast(_schemeItem, PathSchemeItemStringReplacer)
                            ' Acts only on text already built, so order matters: Static "A/B",
                            ' then a replacer from "/" to "\", then Static "/C" gives "A\B/C".
                            _retVal = Replace(_retVal, .From, .[To], Compare:= .CompareMethod)
                        End With

                    Case TypeOf _schemeItem Is PathSchemeItemPropertyVault
                        ' Takes the first property whose display name matches; a missing property
                        ' or a null value appends nothing.
                        _retVal &= parentPropertyValues.FirstOrDefault(Function(x) x.ToDisplayName = DirectCast(_schemeItem, PathSchemeItemPropertyVault).PropertyDefinition.DispName)?.Val?.ToString()

                End Select
            Next

            Return _retVal
        End Function
    End Class
End Namespace
