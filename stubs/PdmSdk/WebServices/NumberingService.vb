' Stand-in for the PDM system's server/web services: the numbering service and how the store generates numbers.
Imports Autodesk.Connectivity.WebServicesTools

Namespace Autodesk.Connectivity.WebServices

	Public Class NumberingService
		Inherits WebServiceBase

		Friend Sub New(manager As WebServiceManager)
			MyBase.New(manager)
		End Sub

		Public Function GetNumberingSchemes(entityClassId As String, type As NumSchmType) As NumSchm()
			Return Store.Read(Function(d) d.NumberingSchemes.Select(Function(n) n.Scheme).Where(Function(s) s.EntClassId = entityClassId AndAlso (type = NumSchmType.All OrElse s.IsAct)).ToArray())
		End Function

	End Class

	Partial Friend Class StoreData

		''' <summary>
		''' The next number of a scheme: its fields' values joined; a counter field takes the next count (zero padded
		''' to its length), free-text and list fields take the inputs in order, fixed fields their text.
		''' </summary>
		Friend Function GenerateNumber(schemeId As Long, fieldInputs As String()) As String
			Dim record = NumberingSchemes.FirstOrDefault(Function(n) n.Scheme.SchmID = schemeId)
			If record Is Nothing Then Throw New WebServiceException($"No numbering scheme with id {schemeId}")
			Dim inputs = New Queue(Of String)(If(fieldInputs, {}))
			Dim number As New Text.StringBuilder
			For Each field In record.Scheme.FieldArray
				Select Case True
					Case TypeOf field Is AutogenField
						Dim counter = DirectCast(field, AutogenField)
						record.Counter = Math.Max(record.Counter + 1, counter.[From])
						number.Append(record.Counter.ToString().PadLeft(counter.Len, "0"c))
					Case TypeOf field Is FreeTxtField
						Dim text = DirectCast(field, FreeTxtField)
						Dim value = If(inputs.Count > 0, inputs.Dequeue(), text.DfltVal)
						If If(value, "").Length < text.MinLen OrElse (text.MaxLen > 0 AndAlso If(value, "").Length > text.MaxLen) Then
							Throw New WebServiceException($"'{value}' does not fit the field {field.Name} of {record.Scheme.Name}")
						End If
						number.Append(value)
					Case TypeOf field Is PredefListField
						Dim list = DirectCast(field, PredefListField)
						Dim value = If(inputs.Count > 0, inputs.Dequeue(), list.DfltVal)
						If Not list.CodeArray.Any(Function(c) c.Code = value) Then Throw New WebServiceException($"'{value}' is not a code of the field {field.Name}")
						number.Append(value)
					Case TypeOf field Is FixedTxtField
						number.Append(DirectCast(field, FixedTxtField).FixedTxtVal)
					Case TypeOf field Is DelimField
						number.Append(DirectCast(field, DelimField).DelimVal)
					Case TypeOf field Is WkgrpLabelField
						number.Append(DirectCast(field, WkgrpLabelField).Val)
					Case TypeOf field Is ComplexField
						number.Append(DirectCast(field, ComplexField).ComplexVal)
				End Select
			Next
			Return number.ToString()
		End Function

	End Class

End Namespace
