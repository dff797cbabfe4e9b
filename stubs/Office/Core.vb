' Stand-in for the Office programs' shared library (Microsoft.Office.Core): the three-state flag the callers pass.
Namespace Microsoft.Office.Core

	''' <summary>
	''' A yes/no flag; msoTrue has the value of Visual Basic's True.
	''' </summary>
	Public Enum MsoTriState
		msoFalse = 0
		msoTrue = -1
	End Enum

End Namespace
