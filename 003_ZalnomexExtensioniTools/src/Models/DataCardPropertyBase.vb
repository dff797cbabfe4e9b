' Abstract base for data card property settings, adding a read-only flag, a checkbox-enabled flag
' and an input validation rule that defaults to None. ConfigurationService builds its editing
' controls.
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Models

Namespace Models
	Public MustInherit Class DataCardPropertyBase
		Inherits ConfigurationBase

#Region "Properties"
		Public Property [ReadOnly] As Boolean

		Public Property ReadOnlyCheckboxEnabled As Boolean

		Public Property InputValidationRule As InputValidationRule = Zalnomex.Common.Enums.InputValidationRule.None

#End Region

		''' <summary>
		''' The configuration controls that edit this property.
		''' </summary>
		Public Function ToCommoniToolsConfigurationControls() As IEnumerable(Of Object)
			Return Zalnomex.Extension.iTools.Services.ConfigurationService.ToCommoniToolsConfigurationControls(Me)
		End Function

	End Class
End Namespace
