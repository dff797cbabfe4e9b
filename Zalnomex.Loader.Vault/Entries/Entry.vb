Namespace Zalnomex.Common.Extension.Entries
	''' <summary>
	''' An entry of an extension: the class a loader finds in an extension assembly, creates and hands
	''' itself to through Load.
	''' </summary>
	Public Interface Entry
		Sub Load(ByRef loader As Object)
	End Interface
End Namespace
