Namespace Interfaces
	''' <summary>
	''' The vault service of a host (explorer, job processor, server extension).
	''' </summary>
	Public Interface IVaultService
	End Interface
End Namespace
