Imports Autodesk.Connectivity.WebServices
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Vault.Services

Namespace Models
	Partial Public Class ConditionList

		''' <summary>
		''' Whether an entity with these property values meets the list: every condition (All) or
		''' at least one (Any), each checked by VaultService.ValidateCondition.
		''' </summary>
		Public Function EntityMatches(entityPropertyInstances As IEnumerable(Of PropInst)) As Boolean
			If ListValidation = AllOrAny.Any Then
				Return Conditions.Any(Function(x) VaultService.Instance.ValidateCondition(x, entityPropertyInstances))
			End If
			Return Conditions.All(Function(x) VaultService.Instance.ValidateCondition(x, entityPropertyInstances))
		End Function

	End Class
End Namespace
