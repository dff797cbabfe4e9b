Namespace Interfaces
	''' <summary>
	''' A vault property control: its edited value, written back on CommitValue.
	''' </summary>
	Public Interface IVaultControlExtension
		ReadOnly Property Value As Object
		Sub CommitValue()
	End Interface
End Namespace
