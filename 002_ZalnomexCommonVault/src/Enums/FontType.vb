Namespace Enums
	''' <summary>
	''' Where a watermark's font comes from: System is a font the PDF library has built in (the
	''' default Arial is read that way), External a TrueType file of the Windows fonts folder. Text
	''' and Image are the kinds of watermark content.
	''' </summary>
	Public Enum FontType
		System = 0
		Arial = System
		External = 1
		Text = 2
		Image = 3
	End Enum
End Namespace
