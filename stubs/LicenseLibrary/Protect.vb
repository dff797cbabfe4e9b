' Stand-in for the licence library Cadcraft.CLS: the product check that always refuses.
Namespace Cadcraft.CLS

	''' <summary>
	''' No licence can be had here: validation never gives a valid result, the licence information only says so and
	''' releasing a floating licence has nothing to release.
	''' </summary>
	Public NotInheritable Class Protect

		Private Shared ReadOnly _products As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

		Private Sub New()
		End Sub

		''' <summary>
		''' Makes the product known to the library, by name, with its product number and description. The flag changes
		''' nothing here: no registration leads to a licence.
		''' </summary>
		Public Shared Sub RegisterProduct(productName As String, productKey As Integer, description As String, flag As Boolean)
			_products(productName) = String.Format("{0} ({1}, product {2})", description, productName, productKey)
		End Sub

		Public Shared Function Validate(productName As String) As Code.ValidResult
			Return If(_products.ContainsKey(productName), Code.ValidResult.NoLicense, Code.ValidResult.NotRegistered)
		End Function

		''' <summary>
		''' Reports, for each registered product, that no licence is present.
		''' </summary>
		Public Shared Sub ShowLicenseInfo()
			If _products.Count = 0 Then
				Console.WriteLine("Licence information: no product registered, no licence present.")
			End If
			For Each product In _products.Values
				Console.WriteLine("Licence information: " & product & ": no licence present.")
			Next
		End Sub

		''' <summary>
		''' No floating licence is ever held, so there is nothing to give back.
		''' </summary>
		Public Shared Sub ReleaseFloatingLicense(productName As String)
		End Sub

	End Class

End Namespace
