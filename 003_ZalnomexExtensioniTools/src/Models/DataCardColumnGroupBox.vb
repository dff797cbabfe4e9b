' Group box column whose configuration name is always the GroupBox constant, while the caller's
' text becomes its DisplayName.
Imports Zalnomex.Extension.iTools.Constants

Namespace Models
	Public Class DataCardColumnGroupBox
		Inherits DataCardColumnBase

		Public Property Icon As Byte()

		Public Sub New(displayName As String)
			MyBase.new(DataCardColmunConfigurationNames.GroupBox)
			MyBase.DisplayName = displayName
		End Sub
	End Class
End Namespace
