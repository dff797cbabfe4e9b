' Stand-in for the CAD program's API: the enumerations the project names. Values are the stand-in's
' own; where the project's code casts a number to an enum, that number is the member it stands for.

Namespace Inventor

	Public Enum DocumentTypeEnum
		kUnknownDocumentObject = 1000
		kPartDocumentObject = 1001
		kAssemblyDocumentObject = 1002
		kDrawingDocumentObject = 1003
		kPresentationDocumentObject = 1004
		kForeignModelDocumentObject = 1005
	End Enum

	''' <summary>Shares its document values with DocumentTypeEnum, so the two compare equal.</summary>
	Public Enum ObjectTypeEnum
		''' <summary>
		''' Only the part document member is defined here, while the library's ObjectTypeEnum names
		''' a great many object types besides.
		''' </summary>
		kPartDocumentObject = DocumentTypeEnum.kPartDocumentObject
	End Enum

	Public Enum BOMStructureEnum
		kDefaultBOMStructure = 100
		kNormalBOMStructure = 101
		kPhantomBOMStructure = 102
		kReferenceBOMStructure = 103
		kPurchasedBOMStructure = 104
		kInseparableBOMStructure = 105
		kVariesBOMStructure = 106
	End Enum

	Public Enum PrintRangeEnum
		kPrintAllSheets = 14081
		kPrintCurrentSheet = 14082
		kPrintSheetRange = 14083
	End Enum

	Public Enum PrintOrientationEnum
		kPortraitOrientation = 13569
		kLandscapeOrientation = 13570
	End Enum

	Public Enum PrintColorModeEnum
		kPrintGrayScale = 13315
	End Enum

	Public Enum PrintScaleModeEnum
		kPrintFullScale = 13826
	End Enum

	Public Enum PaperSizeEnum
		kPaperSizeA = 14338
		kPaperSizeA4 = 14340
	End Enum

	Public Enum DWFPublishModeEnum
		kCompleteDWFPublish = 1
	End Enum

	Public Enum AccuracyEnum
		kLow = 1
	End Enum

	Public Enum DrawingSheetSizeEnum
		kA3DrawingSheetSize = 9987
	End Enum

	Public Enum PageOrientationTypeEnum
		kLandscapePageOrientation = 10242
		kPortraitPageOrientation = 10243
	End Enum

	Public Enum StyleTypeEnum
		kStandardStyleType = 71437
	End Enum

	Public Enum StyleLocationEnum
		kLocalStyleLocation = 1
	End Enum

	Public Enum AssetTypeEnum
		kMaterialAssetType = 1
		kAppearanceAssetType = 2
	End Enum

	Public Enum ThumbnailSaveOptionEnum
		kActiveComponentIsoViewOnSave = 1
	End Enum

	Public Enum UnitsTypeEnum
		kDefaultDisplayLengthUnits = 1
	End Enum

	Public Enum IOMechanismEnum
		kFileBrowseIOMechanism = 1
	End Enum

	Public Enum OLEDocumentTypeEnum
		kOLEDocumentLinkObject = 3329
		kOLEDocumentEmbeddingObject = 3330
	End Enum

	Public Enum OLEVerbEnum
		kOpenOLEVerb = 3076
	End Enum

	Public Enum MemberManagerErrorsEnum
		kMemberManagerNoError = 1
	End Enum

	Public Enum SelectionDeviceEnum
		kGraphicsWindowSelection = 1
	End Enum

	Public Enum CommandBarTypeEnum
		kPopUpCommandBar = 1
	End Enum

	Public Enum CommandTypesEnum
		kFilePropertyEditCmdType
	End Enum

	Public Enum PropertyTypeEnum
		kFileProperty = 1
	End Enum

End Namespace
