' Stand-in for the licence library Cadcraft.CLS: the results of a licence check.
Namespace Cadcraft.CLS.Code

	''' <summary>
	''' The stand-in's Validate only ever gives NoLicense or NotRegistered.
	''' </summary>
	Public Enum ValidResult
		LicenseIsNormal
		LicenseIsFloating
		NoLicense
		NotRegistered
	End Enum

End Namespace
