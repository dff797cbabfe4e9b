Namespace Enums
	''' <summary>
	''' Whether property definitions are added to entities or removed from them.
	''' </summary>
	Public Enum AddOrRemove
		Add = 0
		Remove = 1
	End Enum
End Namespace
