' Stand-in for AutoCAD's COM interop: the enumerations of Autodesk.AutoCAD.Interop.Common that the callers name.
Namespace Autodesk.AutoCAD.Interop.Common

	''' <summary>
	''' Rotation of a plot. The values follow the project's own PlotRotation enumeration (0 to 3).
	''' </summary>
	Public Enum AcPlotRotation
		ac0degrees = 0
		ac90degrees = 1
		ac180degrees = 2
		ac270degrees = 3
	End Enum

	''' <summary>
	''' Area a plot covers. The values follow the project's own PrintRange enumeration (Extents 0, Limits 1).
	''' </summary>
	Public Enum AcPlotType
		acExtents = 0
		acLimits = 1
	End Enum

	Public Enum AcActiveSpace
		acModelSpace = 0
		acPaperSpace = 1
	End Enum

	Public Enum AcRegenType
		acActiveViewport = 0
	End Enum

	Public Enum AcPlotScale
		acScaleToFit = 0
	End Enum

End Namespace
