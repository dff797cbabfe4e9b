Imports Ac = Autodesk.Connectivity.WebServices
Imports Adsk = Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports IEntity = Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Utils.ExtensionMethods
Imports Zalnomex.Common.Vault.Utils.ExtensionMethods
Imports VDF = Autodesk.DataManagement.Client.Framework

Namespace Services
Partial Public Class VaultService

    ''' <summary>
    ''' Removes property entries from the specified entities whose current values
    ''' already equal the values to assign, so that they need no update.
    ''' </summary>
    ''' <param name="ents"></param>
    Public Sub RemoveNoNeedOfUpdateProperties(ents As Dictionary(Of IEntity, Dictionary(Of Ac.PropDef, Object)))

        ' GetProperties takes one entity class per call, so the entities are batched by class to
        ' make one request per class.
        Dim toremove = From ent In ents
                       Group By ent.Key.EntityClass.ServerId
                       Into EntityGroup = Group

        ' Removals are collected first and applied after the loop, because removing from a
        ' dictionary while it is being enumerated throws InvalidOperationException.
        Dim _reset As New List(Of KeyValuePair(Of IEntity, Ac.PropDef))

        For Each _ents In toremove

            Dim iterationIDs = (From _ent In _ents.EntityGroup Select _ent.Key.EntityIterationId).ToArray
            ' The ids from every entity in the group are combined without removing duplicates, so
            ' one call covers every entity and definition pair.
            Dim propdefIDs = _ents.EntityGroup.
                                  SelectMany(Function(x) From x2 In x.Value.Keys Select x2.Id).ToArray

            ' The service call is skipped when no entity in this class has pending properties.
            If propdefIDs.Any Then

                Dim props = Connection.WebServiceManager.PropertyService.GetProperties(_ents.ServerId,
                                                                                       iterationIDs,
                                                                                       propdefIDs)

                If props IsNot Nothing AndAlso props.Any Then

                    For Each pi In _ents.EntityGroup
                        Dim ent As IEntity = pi.Key

                        For Each prop In pi.Value
                            Dim pd As Ac.PropDef = prop.Key

                            Dim c As New Models.Condition With {.PropertyDefinition = pd,
                                .ValidationCondition = Condition.Is, .Value = prop.Value}

                            ' A match means the stored value already equals the value to assign,
                            ' so that pair is dropped from ents.
                            If ValidateCondition(c, props) Then
                                _reset.Add(New KeyValuePair(Of IEntity, Ac.PropDef)(ent, pd))
                            End If
                        Next

                    Next

                End If

            End If

        Next

        For Each _e In _reset
            ' Only the property entry is removed; an entity whose properties all match stays in
            ' ents with an empty dictionary.
            ents(_e.Key).Remove(_e.Value)
        Next

    End Sub

    ''' <summary>
    ''' Verifies whether the specified property definitions in a dictionary are supported
    ''' by a specified entity.
    ''' </summary>
    ''' <param name="kvp">An entity and its property definitions with values to assign.</param>
    ''' <returns>False if one or more supplied propdefs cannot be updated.</returns>
    Public Function PdefsSupported(kvp As KeyValuePair(Of IEntity,
                                                         Dictionary(Of Ac.PropDef, Object))) _
                                                            As Object

        ' All returns True for an empty dictionary. The result is a boxed Boolean because the
        ' return type is Object.
        Return kvp.Value.ToList() _
            .All(Function(pdef) PropertyDefinitionSupportedByEntity(pdef.Key, kvp.Key))

    End Function

    ''' <summary>
    ''' Updates the values in ents with property definition values based on value keys
    ''' defined in associated property mapping definition.
    ''' </summary>
    ''' <param name="ents">Entities with property definitions representing both input and 
    ''' configured values for the specified entities.</param>
    Public Sub LoadPropertyValuesByPropertyValueKeys(ByRef ents As Dictionary(Of IEntity,
                                                                                Dictionary(Of Ac.PropDef, Object)))

        ' New dictionaries are built and assigned back through ByRef, so the caller's original
        ' inner dictionaries are left unmodified.
        Dim _ents As New Dictionary(Of IEntity, Dictionary(Of Ac.PropDef, Object))

        For Each ent In ents

            Dim propKvp As New Dictionary(Of Ac.PropDef, Object)

            For Each prop In ent.Value

                Dim value As Object = prop.Value

                ' Only string values are checked against the keywords, and they must match
                ' exactly. Any other value passes through unchanged.
                If prop.Value IsNot Nothing AndAlso TypeOf prop.Value Is String Then

                    Select Case prop.Value
                        Case "Current Date Long"
                            ' Local time, formatted with the current thread culture.
                            value = DateTime.Now.ToLongDateString()
                        Case "Current Date Short"
                            value = DateTime.Now.ToShortDateString()
                        Case "Reset"
                            value = prop.Key.DfltVal
                        Case "Set Blank"
                            value = Nothing
                        Case "User"
                            value = Connection.UserName
                    End Select

                End If

                ' Add cannot hit a duplicate key here, because the keys come from a dictionary.
                propKvp.Add(prop.Key, value)

            Next

            _ents.Add(ent.Key, propKvp)

        Next

        ents = _ents

    End Sub

    ''' <summary>
    ''' Gets the property definitions and values for specified copy property definitions
    ''' stored on a specified entity.
    ''' </summary>
    ''' <param name="sourceEntity">The entity to query.</param>
    ''' <param name="copyProperties">The property definitions to load from en entity
    ''' instance.</param>
    ''' <returns>A Dictionary keyed by PropDef with corresponding values copied from
    ''' specified entity.</returns>
    Public Function GetCopyProperties(sourceEntity As IEntity,
                                      copyProperties As IEnumerable(Of Models.CopyProperty)) _
                                        As Dictionary(Of Ac.PropDef, Object)

        ' Values for every property definition of the class are read for the single iteration, and
        ' the wanted ones are picked below.
        Dim SourceProperties = _
            Connection.WebServiceManager.PropertyService.GetProperties(sourceEntity.EntityClass.ServerId,
                                                                       sourceEntity.EntityIterationId.ToSingleArray,
                                                                       Me(sourceEntity.EntityClass.ServerId).ToIds)

        Dim kvps As New Dictionary(Of Ac.PropDef, Object)

        For Each pd In copyProperties
            Dim value = SourceProperties.FirstOrDefault(
                Function(p) p.PropDefId = pd.FromPropertyDefinition.Id)
            ' Copy properties with no value on the source are skipped, so the result can have
            ' fewer entries than copyProperties. Two copy properties with the same definition make
            ' Add throw.
            If value IsNot Nothing Then kvps.Add(pd.ToPropertyDefinition, value.Val)
        Next

        Return kvps

    End Function

    ''' <summary>
    ''' Gets the most current version of specified property definitions for a specified
    ''' entity class.
    ''' </summary>
    ''' <param name="type">The object type .</param>
    ''' <param name="props">The names of the property definitions to find.</param>
    ''' <returns>A collection of propertyDefinition objects.</returns>
    Public Function GetPropertyDefinitions(type As String, props As IEnumerable(Of String)) _
        As IEnumerable(Of Ac.PropDef)

        ' Display names must match exactly. Names that are not found are silently left out.
        Return Me(type).Where(Function(pdef) props.Contains(pdef.DispName)).ToArray

    End Function

    ''' <summary>
    ''' Returns latest property values for specifies entities and properties.
    ''' </summary>
    Private Function GetPropertyInstances(ents As IEnumerable(Of IEntity),
                                          props As IEnumerable(Of String)) _
                                            As IEnumerable(Of Ac.PropInst)

        ' The class of the first entity is used for all of them. An empty ents makes First throw.
        Dim pds = GetPropertyDefinitions(ents.First.EntityClass.ServerId, props)

        Return Connection.WebServiceManager.PropertyService.GetProperties(
                                                        ents.First.EntityClass.ServerId,
                                                        ents.Select(Function(e) _
                                                            e.EntityIterationId).ToArray,
                                                            pds.Select(Function(pd) _
                                                                pd.Id).ToArray)

    End Function

    Private Function GetGroupedByEnt(propInsts As IEnumerable(Of Ac.PropInst),
                               ents As IEnumerable(Of IEntity)) As Dictionary(Of IEntity, List(Of Ac.PropInst))

        Dim _ents As New Dictionary(Of IEntity, List(Of Ac.PropInst))

        If propInsts IsNot Nothing Then

            Dim grouped = From _pv In propInsts.Select(Function(pv) pv)
                          Group By _pv.EntityId Into Group

            For Each pie In grouped
                ' EntityId is matched against EntityIterationId. First throws if no entity
                ' matches.
                Dim ent = ents.First(Function(e) e.EntityIterationId = pie.Group.First.EntityId)
                _ents.Add(ent, pie.Group.ToList())
            Next

        End If

        Return _ents

    End Function

    Public Function GetPropertyValue(ent As IEntity, prop As String) As Ac.PropInst

        Dim list As New List(Of Ac.PropInst)

        Dim propInsts = GetPropertyInstances({ent}, {prop})

        GetGroupedByEnt(propInsts, {ent}).
            ToList.ForEach(Sub(pie) list.Add(pie.Value.FirstOrDefault))

        ' Returns Nothing when the service returned no instance.
        Return list.FirstOrDefault

    End Function

End Class
End Namespace
