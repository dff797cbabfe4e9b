' Builds a name by walking a naming scheme's items in order and appending one piece of text per
' item. A piece can be part of the parent entity's or the attachment's file name, static text, a
' culture-formatted date, a model state name, or a Vault property value of the parent entity or of
' a parent item. The shorter overloads supply defaults or fetch property values from the Vault
' property service, and all of them end in the six-argument overload that does the concatenation.
' Subscribers to the shared event are called before and after each item and may rewrite the name
' built so far.
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Utils
Imports System.IO

Namespace Services
    Public Class NamingSchemeService

        ''' <summary>
        ''' The scheme, the item and the name built so far are passed ByRef, so a handler can
        ''' replace them; the parent item's properties and the model state name are not passed to
        ''' handlers.
        ''' </summary>
        Public Delegate Sub OnGetNameByNameSchemeItemEventHandler(ByRef scheme As NamingSchemeBase, ByRef schemeItem As Object, attachmentName As String, parentEntity As IEntity, parentPropertyValues As IEnumerable(Of PropInst), ByRef newName As String, beforeOrAfter As BeforeOrAfter)
        Public Shared Event OnGetNameByNameSchemeItem As OnGetNameByNameSchemeItemEventHandler

        ''' <summary>
        ''' Forwards with no parent item and an empty model state name, so parent-item property
        ''' items and model state items append nothing.
        ''' </summary>
        Public Shared Function GetNameByNameScheme(scheme As NamingSchemeBase, attachmentName As String, parentEntity As IEntity)
            Return GetNameByNameScheme(scheme, attachmentName, parentEntity, Nothing, String.Empty)
        End Function

        Public Shared Function GetNameByNameScheme(scheme As NamingSchemeBase, attachmentName As String, parentEntity As IEntity, parentItem As IEntity, modelStateName As String) As String
            Dim parentPropertyValues = Enumerable.Empty(Of PropInst)
            Dim parentItemPropertyValues = Enumerable.Empty(Of PropInst)

            ' Reads the parent entity iteration's values for the property ids taken from
            ' VaultService.Instance for its entity class, in one web service call; a null parent
            ' leaves the list empty.
            If Not parentEntity Is Nothing Then parentPropertyValues = VaultService.Instance.Connection.WebServiceManager.PropertyService.GetProperties(parentEntity.EntityClass.ServerId, parentEntity.EntityIterationId.ToSingleArray, VaultService.Instance(parentEntity.EntityClass.ServerId).ToIds)
            If Not parentItem Is Nothing Then parentItemPropertyValues = VaultService.Instance.Connection.WebServiceManager.PropertyService.GetProperties(parentItem.EntityClass.ServerId, parentItem.EntityIterationId.ToSingleArray, VaultService.Instance(parentItem.EntityClass.ServerId).ToIds)

            Return GetNameByNameScheme(scheme, attachmentName, parentEntity, parentPropertyValues, parentItemPropertyValues, modelStateName)
        End Function

        ''' <summary>
        ''' Uses property values the caller already fetched, so no server call is made; parent-item
        ''' property items and model state items add nothing.
        ''' </summary>
        Public Shared Function GetNameByNameScheme(scheme As NamingSchemeBase, attachmentName As String, parentEntity As IEntity, parentPropertyValues As IEnumerable(Of PropInst)) As String
            Return GetNameByNameScheme(scheme, attachmentName, parentEntity, parentPropertyValues, Enumerable.Empty(Of PropInst), String.Empty)
        End Function

        Public Shared Function GetNameByNameScheme(scheme As NamingSchemeBase, attachmentName As String, parentEntity As IEntity, parentPropertyValues As IEnumerable(Of PropInst), parentItemPropertyValues As IEnumerable(Of PropInst), modelStateName As String) As String

            ' Starts empty, so an empty scheme gives an empty string; an item of an unmatched type
            ' adds nothing but still raises both events.
            Dim _retVal As String = String.Empty

            For Each _schemeItem In scheme.SchemeItems
                RaiseEvent OnGetNameByNameSchemeItem(scheme, _schemeItem, attachmentName, parentEntity, parentPropertyValues, _retVal, BeforeOrAfter.Before)

                Select Case True
                    Case TypeOf _schemeItem Is NamingSchemeItemParentName
                        ' Requires a non-null parentEntity whenever the scheme holds this item or
                        ' a parent extension item, otherwise this line throws.
                        _retVal &= Path.GetFileNameWithoutExtension(parentEntity.EntityName)

                    Case TypeOf _schemeItem Is NamingSchemeItemAttachmentName
                        ' Stripping twice removes the folder and up to two extensions, e.g.
                        ' "C:\out\plan.dwg.pdf" gives "plan", and "plan.pdf" also gives "plan".
                        _retVal &= Path.GetFileNameWithoutExtension(Path.GetFileNameWithoutExtension(attachmentName))

                    Case TypeOf _schemeItem Is NamingSchemeItemVariable
                        Select Case DirectCast(_schemeItem, NamingSchemeItemVariable).VariableType
                            Case NamingSchemeItemVariableType.CurrentDateShort
                                _retVal &= Date.Now.ToShortDateString()
                            Case NamingSchemeItemVariableType.CurrentDateLong
                                _retVal &= Date.Now.ToLongDateString()
                            Case Else
                        End Select

                    Case TypeOf _schemeItem Is NamingSchemeItemParentExtension
                        ' Keeps the leading dot, e.g. ".idw"; the result is empty when the name
                        ' has no extension.
                        _retVal &= Path.GetExtension(parentEntity.EntityName)

                    Case TypeOf _schemeItem Is NamingSchemeItemAttachmentExtension
                        _retVal &= Path.GetExtension(attachmentName)

                    Case TypeOf _schemeItem Is NamingSchemeItemStatic
                        _retVal &= DirectCast(_schemeItem, NamingSchemeItemStatic).StaticText

                    Case TypeOf _schemeItem Is NamingSchemeItemPropertyVault
                        ' Takes the first property whose display name matches; a missing property
                        ' or a null value appends nothing, because concatenating Nothing adds an
                        ' empty string.
                        _retVal &= parentPropertyValues.FirstOrDefault(Function(x) x.ToDisplayName = DirectCast(_schemeItem, NamingSchemeItemPropertyVault).PropertyDefinition.DispName)?.Val?.ToString()

                    Case TypeOf _schemeItem Is NamingSchemeItemModelStateName
                        _retVal &= modelStateName

                    Case TypeOf _schemeItem Is NamingSchemeItemPropertyVaultParentItem
                        _retVal &= parentItemPropertyValues.FirstOrDefault(Function(x) x.ToDisplayName = DirectCast(_schemeItem, NamingSchemeItemPropertyVaultParentItem).PropertyDefinition.DispName)?.Val?.ToString()
                End Select

                ' Raised after this item's text is appended, so a handler sees, and may edit, a
                ' result that already includes it.
                RaiseEvent OnGetNameByNameSchemeItem(scheme, _schemeItem, attachmentName, parentEntity, parentPropertyValues, _retVal, BeforeOrAfter.After)
            Next

            Return _retVal
        End Function
    End Class
End Namespace
