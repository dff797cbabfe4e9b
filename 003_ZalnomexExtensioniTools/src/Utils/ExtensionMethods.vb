' Maps a Vault property definition to a data card control model chosen by its data type, asking
' the Vault property service whether a text property has list values, which makes it a combo box
' instead of a text box.
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Services

Namespace Utils
    Public Module ExtensionMethods

        <System.Runtime.CompilerServices.Extension>
        Public Function ToDataCardPropertyConfiguration(propertyDefinition As Autodesk.Connectivity.WebServices.PropDef)
            Select Case propertyDefinition.Typ
                Case Autodesk.Connectivity.WebServices.DataType.Bool
                    Return New Zalnomex.Extension.iTools.Models.DataCardPropertyVaultCheckBox(propertyDefinition)

                Case Autodesk.Connectivity.WebServices.DataType.DateTime
                    Return New Zalnomex.Extension.iTools.Models.DataCardPropertyVaultDatePicker(propertyDefinition)

                ' Numeric properties get the same text box model as free text.
                Case Autodesk.Connectivity.WebServices.DataType.Numeric
                    Return New Zalnomex.Extension.iTools.Models.DataCardPropertyVaultTextBox(propertyDefinition)

                Case Autodesk.Connectivity.WebServices.DataType.Text
                    ' Only the first entity class association is queried, so EntClassAssocArray
                    ' must be non-empty or First throws; this server call runs for every text
                    ' property mapped.
                    Dim propertyDefinitionInfo = VaultService.Instance.Connection.WebServiceManager.PropertyService.GetPropertyDefinitionInfosByEntityClassId(propertyDefinition.EntClassAssocArray.First.EntClassId, ToSingleArray(propertyDefinition.Id)).FirstOrDefault
                    ' A missing info record, a null list and an empty list all count as free text.
                    If propertyDefinitionInfo Is Nothing OrElse propertyDefinitionInfo.ListValArray Is Nothing OrElse Not propertyDefinitionInfo.ListValArray.Any Then
                        Return New Zalnomex.Extension.iTools.Models.DataCardPropertyVaultTextBox(propertyDefinition)
                    Else
                        Return New Zalnomex.Extension.iTools.Models.DataCardPropertyVaultComboBox(propertyDefinition)
                    End If

                Case Autodesk.Connectivity.WebServices.DataType.Image
                    Return New Zalnomex.Extension.iTools.Models.DataCardPropertyVaultImage(propertyDefinition)

                ' The message names the method but not the unmatched data type.
                Case Else
                    Throw New System.Exception(String.Format("Unknown datatype in {0} extension method", NameOf(ToDataCardPropertyConfiguration)))

            End Select
        End Function

    End Module
End Namespace
