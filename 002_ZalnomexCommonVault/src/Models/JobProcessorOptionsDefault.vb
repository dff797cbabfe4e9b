Namespace Models
	''' <summary>
	''' Names of the job processor option properties, as their change notifications carry them.
	''' </summary>
	Public NotInheritable Class JobProcessorOptionsDefault

		''' <summary>
		''' Each value is spelled exactly as its constant's name, so it can be compared with a
		''' property name taken from a change notification; a value spelled differently from that
		''' property no longer matches it.
		''' </summary>
		Public Const AllColorAsBlack As String = "AllColorAsBlack"
		Public Const ConfigFilePath As String = "ConfigFilePath"
		Public Const Configuration As String = "Configuration"
		Public Const CustomBeginSheet As String = "CustomBeginSheet"
		Public Const CustomEndSheet As String = "CustomEndSheet"
		Public Const ExportAllProperties As String = "ExportAllProperties"
		Public Const ExportAllViews As String = "ExportAllViews"
		Public Const ExportBodyNames As String = "ExportBodyNames"
		Public Const ExportProperties As String = "ExportProperties"
		Public Const ExportTemplates As String = "ExportTemplates"
		Public Const ExportViews As String = "ExportViews"
		Public Const FileStructure As String = "FileStructure"
		Public Const GenerateAndAttachStepFile As String = "GenerateAndAttachStepFile"
		Public Const GeometryType As String = "GeometryType"
		Public Const Height As String = "Height"
		Public Const HideWorkFeatures As String = "HideWorkFeatures"
		Public Const IncludeAllModelStates As String = "IncludeAllModelStates"
		''' <summary>
		''' This name, the next one and IncludeModelStates all begin with IncludeModelState, so a
		''' prefix test would match several of them; names must be compared as whole strings.
		''' </summary>
		Public Const IncludeModelStateiPropertyName As String = "IncludeModelStateiPropertyName"
		Public Const IncludeModelStateiPropertyValue As String = "IncludeModelStateiPropertyValue"
		Public Const IncludeModelStates As String = "IncludeModelStates"
		Public Const IncludeSketches As String = "IncludeSketches"
		Public Const ItemNumberiProperty As String = "ItemNumberiProperty"
		Public Const LimitToEntitiesInDvrs As String = "LimitToEntitiesInDvrs"
		Public Const OutputFileType As String = "OutputFileType"
		Public Const PublishAllSheets As String = "PublishAllSheets"
		Public Const PublishMode As String = "PublishMode"
		Public Const RemoveLineWeights As String = "RemoveLineWeights"
		Public Const SetIsoView As String = "SetIsoView"
		Public Const SheetRange As String = "SheetRange"
		Public Const StepFileOptions As String = "StepFileOptions"
		Public Const UseInventor As String = "UseInventor"
		Public Const VectorResolution As String = "VectorResolution"
		''' <summary>
		''' Because these are Const, their values are copied into each assembly that uses them when
		''' it is compiled, so changing a value also means rebuilding those assemblies.
		''' </summary>
		Public Const Version As String = "Version"
		Public Const View As String = "View"
		Public Const VisualizationQuality As String = "VisualizationQuality"
		Public Const Width As String = "Width"
		Public Const WorkAxesExport As String = "WorkAxesExport"
		Public Const WorkPlaneExport As String = "WorkPlaneExport"
		Public Const WorkPointExport As String = "WorkPointExport"
		''' <summary>
		''' The names run in alphabetical order, ignoring case, from AllColorAsBlack to XTBrep; a
		''' new option goes in its sorted place, where a duplicate would stand beside the name it
		''' repeats.
		''' </summary>
		Public Const XTBrep As String = "XTBrep"

	End Class
End Namespace
