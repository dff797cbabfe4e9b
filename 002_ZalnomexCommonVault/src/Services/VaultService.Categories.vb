' Changes Vault entities through the shared Connection's web service manager in three ways: it
' adds or removes property definitions, writes control values as property values, and reassigns
' categories. UpdatePropertyDefinitions picks the file, folder, item or custom-entity service from
' the first entity's server id. It wraps the returned records back into entity objects.
' CommitValues matches each control to a definition in PropertyDefinitions, then sends files to
' one of two setters and other entities to SetPropertyValue. Each UpdateCategory overload builds a
' dictionary of entity to category and passes it to the overload that takes that dictionary.
Imports System.IO
Imports Zalnomex.Common.Vault.Services.VaultExplorer
Imports Zalnomex.Common.Vault.Utils

Imports VDF = Autodesk.DataManagement.Client.Framework
Imports WSC = Autodesk.Connectivity.WebServices
Imports VDFC = Autodesk.DataManagement.Client.Framework.Vault.Currency

Imports Autodesk.DataManagement.Client.Framework.Forms.Library
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.Connectivity.Explorer.Extensibility
Imports Autodesk.DataManagement.Client.Framework.Vault.Results
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections


Namespace Services
    Partial Public Class VaultService

        ''' <summary>
        ''' ents must not be empty, because First on the server id line throws otherwise. The first
        ''' entity's class decides which service handles the whole batch. The result lists the
        ''' updated entities first, then any inputs the service did not return.
        ''' </summary>
        Public Function UpdatePropertyDefinitions(ents As IEnumerable(Of VDFC.Entities.IEntity), addDefinitions As IEnumerable(Of WSC.PropDef), removeDefinitions As IEnumerable(Of WSC.PropDef)) As IEnumerable(Of VDFC.Entities.IEntity)

            Dim uEnts As New List(Of VDFC.Entities.IEntity)

            ' Only the file and item calls take this comment; the folder and custom-entity calls
            ' have no comment parameter.
            Dim sFileComment As String = "Add properties"
            ' The null-conditional turns a Nothing definitions list into a Nothing array, not an
            ' empty one, and that value goes to the service unchanged.
            Dim aAddPropDefIDs = addDefinitions?.Select(Function(pd) pd.Id).ToArray
            Dim aRemovePropDefIDs = removeDefinitions?.Select(Function(pd) pd.Id).ToArray

            Dim sEntType = ents.First.EntityClass.ServerId

            Select Case sEntType
                Case "FILE"
                    ' Files and items are addressed by master ids, while folders and custom
                    ' entities further down are addressed by ids.
                    Dim oUpdates = Connection.WebServiceManager.DocumentService.UpdateFilePropertyDefinitions(ents.ToMasterIds, aAddPropDefIDs, aRemovePropDefIDs, sFileComment)
                    If Not oUpdates Is Nothing Then
                        ' Records are wrapped only when the first returned file has a Name. If it
                        ' does not, no service result is kept, and the inputs come back through
                        ' the fallback below.
                        If oUpdates.Any AndAlso oUpdates.First.Name IsNot Nothing Then
                            uEnts.AddRange((From e In oUpdates Select New VDFC.Entities.FileIteration(Connection, e)).ToArray)
                        End If
                    End If
                Case "FLDR"

                    Dim oUpdates = Connection.WebServiceManager.DocumentServiceExtensions.UpdateFolderPropertyDefinitions(ents.ToIds, aAddPropDefIDs, aRemovePropDefIDs)
                    If Not oUpdates Is Nothing Then
                        ' For folders, items and custom entities, the result is kept only when the
                        ' first record's Id is not -1.
                        If oUpdates.Any AndAlso oUpdates.First.Id <> -1 Then
                            uEnts.AddRange((From e In oUpdates Select New VDFC.Entities.Folder(Connection, e)).ToArray)
                        End If
                    End If
                Case "ITEM"
                    Dim oUpdates = Connection.WebServiceManager.ItemService.UpdateItemPropertyDefinitions(ents.ToMasterIds, aAddPropDefIDs, aRemovePropDefIDs, sFileComment)
                    If Not oUpdates Is Nothing Then
                        If oUpdates.Any AndAlso oUpdates.First.Id <> -1 Then
                            uEnts.AddRange((From e In oUpdates Select New VDFC.Entities.ItemRevision(Connection, e)).ToArray)
                        End If
                    End If
                Case "CUSTENT"
                    Dim oUpdates = Connection.WebServiceManager.CustomEntityService.UpdateCustomEntityPropertyDefinitions(ents.ToIds, aAddPropDefIDs, aRemovePropDefIDs)
                    If Not oUpdates Is Nothing Then
                        If oUpdates.Any AndAlso oUpdates.First.Id <> -1 Then
                            uEnts.AddRange((From e In oUpdates Select New VDFC.Entities.CustomObject(Connection, e)).ToArray)
                        End If
                    End If
            End Select

            ' Inputs are matched to results by EntityMasterId, and unmatched ones are appended
            ' unchanged. For example, with three inputs and two returned records, the third input
            ' is added as passed in. A server id outside the four cases returns every input
            ' unchanged.
            Dim otherEnts = ents.Where(Function(e) Not uEnts.Any(Function(u) u.EntityMasterId = e.EntityMasterId)).ToList
            If otherEnts.Any Then
                uEnts.AddRange(otherEnts)
            End If

            Return uEnts.ToArray
        End Function


        ''' <summary>
        ''' Controls are read late-bound through PropertyName and Value. ent is ByRef, so the
        ''' caller's variable is replaced with the updated entity, which is also returned.
        ''' </summary>
        Public Shared Function CommitValues(controls As List(Of Object), vaultService As VaultService, ByRef ent As VDFC.Entities.IEntity, Optional keepCheckedOut As Boolean = True) As VDFC.Entities.IEntity

            Dim ePropDic = New Dictionary(Of WSC.PropDef, Object)
            For Each c In controls
                ' Definitions are matched by display name, and the first match wins. Any control
                ' without a definition throws below, so nothing is written if even one name is
                ' unknown.
                Dim oDef = vaultService.PropertyDefinitions(ent.EntityClass.ServerId).FirstOrDefault(Function(pd) pd.DispName = c.PropertyName)

                If oDef IsNot Nothing Then

                    Dim oValue = c.Value
                    ' For numeric definitions, a blank or whitespace value such as "" or "  " is
                    ' sent as 0. Values for other types pass through unchanged.
                    If oDef.Typ = WSC.DataType.Numeric AndAlso String.IsNullOrWhiteSpace(oValue) Then
                        oValue = 0
                    End If

                    ' Dictionary.Add throws if two controls resolve to the same definition.
                    ePropDic.Add(oDef, oValue)
                Else
                    Throw New Exception(String.Format("Property missing in vault {0}, unable to set value", c.PropertyName))
                End If

            Next

            Select Case ent.EntityClass.ServerId
                Case "FILE"
                    ' Files go through the VaultExplorer.VaultService setter when the runtime
                    ' instance is of that type. Otherwise they use the unmapped setter, which is
                    ' the only path that reads keepCheckedOut.
                    If TypeOf vaultService Is VaultExplorer.VaultService Then
                        ent = CType(vaultService, VaultExplorer.VaultService).SetPropertyValue(ent, ePropDic).First
                    Else
                        ent = vaultService.SetFilePropertyValuesUnMapped(ent, ePropDic, keepCheckedOut).First
                    End If


                Case Else
                    ' First keeps only the first entity the setter returns.
                    ent = vaultService.SetPropertyValue(ent, ePropDic).First
            End Select

            Return ent


        End Function

#Region "Categories"

        ''' <summary>
        ''' The category is fetched from the server by ID to get a WSC.Cat. Each custom entity is
        ''' wrapped in a new CustomObject before being paired with that category.
        ''' </summary>
        Public Function UpdateCategory(ByRef ents As IEnumerable(Of WSC.CustEnt), cat As VDFC.Entities.EntityCategory) As IEnumerable(Of VDFC.Entities.IEntity)

            Dim sCat = Connection.WebServiceManager.CategoryService.GetCategoryById(cat.ID)

            Dim dic = New Dictionary(Of VDFC.Entities.IEntity, WSC.Cat)

            ents.ToList.ForEach(Sub(e) dic.Add(New VDFC.Entities.CustomObject(Connection, e), sCat))

            Return UpdateCategory(dic)

        End Function

        Public Function UpdateCategory(ByRef ents As IEnumerable(Of VDFC.Entities.IEntity), cat As VDFC.Entities.EntityCategory) As IEnumerable(Of VDFC.Entities.IEntity)

            Dim sCat = Connection.WebServiceManager.CategoryService.GetCategoryById(cat.ID)

            Dim dic = New Dictionary(Of VDFC.Entities.IEntity, WSC.Cat)

            ents.ToList.ForEach(Sub(e) dic.Add(e, sCat))

            Return UpdateCategory(dic)

        End Function

        ''' <summary>
        ''' The given category is used as is, with no server lookup.
        ''' </summary>
        Public Function UpdateCategory(ByRef ents As IEnumerable(Of VDFC.Entities.IEntity), cat As WSC.Cat) As IEnumerable(Of VDFC.Entities.IEntity)
            Dim dic = New Dictionary(Of VDFC.Entities.IEntity, WSC.Cat)
            ents.ToList.ForEach(Sub(e) dic.Add(e, cat))
            Return UpdateCategory(dic)
        End Function

        Public Function UpdateCategory(ByRef ents As IEnumerable(Of WSC.File), cat As WSC.Cat) As IEnumerable(Of VDFC.Entities.IEntity)

            Dim dic = New Dictionary(Of VDFC.Entities.IEntity, WSC.Cat)

            ents.ToList.ForEach(Sub(e) dic.Add(New VDFC.Entities.FileIteration(Connection, e), cat))
            Return UpdateCategory(dic)
        End Function

        Public Function UpdateCategory(ByRef ents As IEnumerable(Of VDFC.Entities.IEntity), catName As String) As IEnumerable(Of VDFC.Entities.IEntity)

            ' Category names are compared case-insensitively via ToLower against the category list
            ' for the first entity's class. If no name matches, catFilter is Nothing and every
            ' entity is paired with Nothing.
            Dim catFilter = Categories(ents.First.EntityClass.ServerId).FirstOrDefault(Function(c) (c.Name.ToLower = catName.ToLower))

            Dim dic = New Dictionary(Of VDFC.Entities.IEntity, WSC.Cat)


            ents.ToList.ForEach(Sub(e) dic.Add(e, catFilter))
            Return UpdateCategory(dic)
        End Function

        Public Function UpdateCategory(ByRef ents As IEnumerable(Of WSC.File), catName As String) As IEnumerable(Of VDFC.Entities.IEntity)

            ' The FILE category list is always used here, and each WSC.File is wrapped in a new
            ' FileIteration.
            Dim catFilter = Categories("FILE").FirstOrDefault(Function(c) (c.Name.ToLower = catName.ToLower))

            Dim dic = New Dictionary(Of VDFC.Entities.IEntity, WSC.Cat)

            ents.ToList.ForEach(Sub(e) dic.Add((New VDFC.Entities.FileIteration(Connection, e)), catFilter))
            Return UpdateCategory(dic)
        End Function

        Public Function UpdateCategory(ByRef ents As IEnumerable(Of VDFC.Entities.FileIteration), catName As String) As IEnumerable(Of VDFC.Entities.IEntity)

            Dim catFilter = Categories("FILE").FirstOrDefault(Function(c) (c.Name.ToLower = catName.ToLower))

            Dim dic = New Dictionary(Of VDFC.Entities.IEntity, WSC.Cat)


            ' FileIteration values are already entities, so they are added without wrapping.
            ents.ToList.ForEach(Sub(e) dic.Add((e), catFilter))
            Return UpdateCategory(dic)
        End Function

#End Region

    End Class

End Namespace
