' Holds the file name of the Inventor application process as a shared constant.
Namespace Constants
	Public Class ProcessNames
		Public Const InventorApplicationProcessName As String = "Inventor.exe"
	End Class
End Namespace
