Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Zalnomex.Common.Vault.Services

Namespace Converters
	''' <summary>
	''' Reads a JSON array of configurations into their configuration classes (by each item's Name,
	''' through ConfigurationService.ToCommonConfigurations); writes them as they are.
	''' </summary>
	Public Class ConfigurationConverter
		Inherits JsonConverter

		Public Overrides Function CanConvert(objectType As Type) As Boolean
			Return True
		End Function

		Public Overrides Function ReadJson(reader As JsonReader, objectType As Type, existingValue As Object, serializer As JsonSerializer) As Object
			If reader.TokenType = JsonToken.Null Then Return Nothing
			Return ConfigurationService.ToCommonConfigurations(JArray.Load(reader).Cast(Of Object)())
		End Function

		Public Overrides Sub WriteJson(writer As JsonWriter, value As Object, serializer As JsonSerializer)
			serializer.Serialize(writer, value)
		End Sub

	End Class
End Namespace
