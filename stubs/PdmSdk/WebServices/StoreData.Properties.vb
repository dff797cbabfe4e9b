' Stand-in for the PDM system's server/web services: how the store reads and writes property values and runs searches.
Namespace Autodesk.Connectivity.WebServices

	Partial Friend Class StoreData

		Friend Function DefinitionsOf(entityClassId As String) As IEnumerable(Of PropDefRecord)
			Return PropertyDefinitions.Where(Function(p) p.Def.EntClassAssocArray IsNot Nothing AndAlso p.Def.EntClassAssocArray.Any(Function(a) a.EntClassId = entityClassId))
		End Function

		''' <summary>The value of a property of an entity: computed for system properties, else the kept value.</summary>
		Friend Function PropertyValue(entityClassId As String, entityId As Long, definition As PropDef) As Object
			Dim value As Object = Nothing
			If definition.IsSys AndAlso SystemProperties.TryCompute(Me, entityClassId, entityId, definition.SysName, value) Then Return value
			Return StoredValue(entityId, definition.Id)?.Val
		End Function

		''' <summary>The instances of the asked properties (all of the class when none are asked) that have a value.</summary>
		Friend Function PropertyInstances(entityClassId As String, entityIds As IEnumerable(Of Long), propDefIds As IEnumerable(Of Long)) As PropInst()
			Dim definitions = If(propDefIds Is Nothing, DefinitionsOf(entityClassId).Select(Function(p) p.Def).ToArray(), propDefIds.Select(Function(id) PropertyDefinition(id).Def).ToArray())
			Dim result As New List(Of PropInst)
			For Each entityId In entityIds
				For Each definition In definitions
					Dim value = PropertyValue(entityClassId, entityId, definition)
					If value IsNot Nothing Then result.Add(New PropInst With {.EntityId = entityId, .PropDefId = definition.Id, .Val = value, .Def = definition})
				Next
			Next
			Return result.ToArray()
		End Function

		''' <summary>Writes property values of one entity: writable system properties into their fields, the rest as kept values.</summary>
		Friend Sub WriteProperties(entityClassId As String, entityId As Long, values As IEnumerable(Of PropInstParam))
			If values Is Nothing Then Return
			For Each value In values
				Dim definition = PropertyDefinition(value.PropDefId).Def
				If definition.IsSys Then
					Dim systemDefinition = SystemProperties.Find(definition.SysName)
					If systemDefinition IsNot Nothing AndAlso SystemProperties.TryWrite(Me, entityClassId, entityId, definition.SysName, value.Val) Then Continue For
					If systemDefinition IsNot Nothing AndAlso Not {"EquivalenceValue", "Thumbnail"}.Contains(definition.SysName) Then
						Throw New WebServiceException($"The property {definition.DispName} is computed by the server")
					End If
				End If
				SetStoredValue(entityId, definition.Id, value.Val)
			Next
		End Sub

#Region "Search"

		''' <summary>
		''' True when an entity meets the conditions: every Must condition holds, no MustNot condition holds, and
		''' (when there are May conditions) at least one May condition holds. Operators: 1 contains, 2 does not
		''' contain, 3 is exactly, 4 is empty, 5 is not empty (text compared without case).
		''' </summary>
		Friend Function Meets(entityClassId As String, entityId As Long, conditions As IEnumerable(Of SrchCond)) As Boolean
			If conditions Is Nothing Then Return True
			Dim mayConditions = conditions.Where(Function(c) c.SrchRule = SearchRuleType.May).ToArray()
			For Each condition In conditions
				Dim met = Holds(entityClassId, entityId, condition)
				If condition.SrchRule = SearchRuleType.Must AndAlso Not met Then Return False
				If condition.SrchRule = SearchRuleType.MustNot AndAlso met Then Return False
			Next
			Return Not mayConditions.Any() OrElse mayConditions.Any(Function(c) Holds(entityClassId, entityId, c))
		End Function

		Private Function Holds(entityClassId As String, entityId As Long, condition As SrchCond) As Boolean
			Dim texts As IEnumerable(Of String)
			If condition.PropTyp = PropertySearchType.SingleProperty Then
				Dim definition = PropertyDefinitions.FirstOrDefault(Function(p) p.Def.Id = condition.PropDefId)
				If definition Is Nothing Then Return False
				texts = {ToText(PropertyValue(entityClassId, entityId, definition.Def))}
			Else
				texts = DefinitionsOf(entityClassId).Select(Function(p) ToText(PropertyValue(entityClassId, entityId, p.Def))).ToArray()
			End If
			Dim wanted = If(condition.SrchTxt, "")
			Select Case condition.SrchOper
				Case 1 : Return texts.Any(Function(t) t.IndexOf(wanted, StringComparison.OrdinalIgnoreCase) >= 0)
				Case 2 : Return texts.All(Function(t) t.IndexOf(wanted, StringComparison.OrdinalIgnoreCase) < 0)
				Case 3 : Return texts.Any(Function(t) String.Equals(t, wanted, StringComparison.OrdinalIgnoreCase))
				Case 4 : Return texts.All(Function(t) t = "")
				Case 5 : Return texts.Any(Function(t) t <> "")
				Case Else : Throw New WebServiceException($"Unknown search operator {condition.SrchOper}")
			End Select
		End Function

		Private Shared Function ToText(value As Object) As String
			Return If(value Is Nothing, "", Convert.ToString(value, Globalization.CultureInfo.InvariantCulture))
		End Function

		''' <summary>One page (100 hits) of a search: the bookmark holds where the next page starts.</summary>
		Friend Shared Function Page(Of T)(hits As IList(Of T), ByRef bookmark As String, ByRef status As SrchStatus) As T()
			Dim start As Integer = 0
			If Not String.IsNullOrEmpty(bookmark) Then Integer.TryParse(bookmark, start)
			Dim result = hits.Skip(start).Take(100).ToArray()
			bookmark = (start + result.Length).ToString()
			status = New SrchStatus With {.TotalHits = hits.Count}
			Return result
		End Function

#End Region

	End Class

End Namespace
