Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Namespace Converters
	''' <summary>
	''' Writes a byte array as a base64 string; reads it back from such a string or from an array of
	''' numbers.
	''' </summary>
	Public Class ByteArrayJsonConverter
		Inherits JsonConverter

		Public Overrides Function CanConvert(objectType As Type) As Boolean
			Return objectType Is GetType(Byte())
		End Function

		Public Overrides Function ReadJson(reader As JsonReader, objectType As Type, existingValue As Object, serializer As JsonSerializer) As Object
			Select Case reader.TokenType
				Case JsonToken.Null
					Return Nothing
				Case JsonToken.StartArray
					Return JArray.Load(reader).Select(Function(x) CByte(x)).ToArray()
				Case Else
					Return Convert.FromBase64String(CStr(reader.Value))
			End Select
		End Function

		Public Overrides Sub WriteJson(writer As JsonWriter, value As Object, serializer As JsonSerializer)
			writer.WriteValue(Convert.ToBase64String(DirectCast(value, Byte())))
		End Sub

	End Class
End Namespace
