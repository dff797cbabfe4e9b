Imports System
Imports Inventor

Namespace Models

	''' <summary>
	''' Print settings for Inventor drawings. The defaults come from field initializers, so they are
	''' in place before the constructor body runs and raise no notices.
	''' </summary>
	Public Class JobProcessorInventorPrint
		Inherits JobProcessorInventorBase

		Public Property Printer As String
			Set(ByVal value As String)
				If String.Equals(_Printer, value) Then Return
				_Printer = value
				OnAutoPropertyChanged()
			End Set
			Get
				Return _Printer
			End Get
		End Property
		Private _Printer As String


		''' <summary>
		''' PaperSize, PaperSizePortrait and PaperSizeLandscape are stored separately. Their
		''' defaults are A, A4 and A, so changing one does not change the others.
		''' </summary>
		Public Property PaperSize As PaperSizeEnum
			Set(ByVal value As PaperSizeEnum)
				If _PaperSize = value Then Return
				_PaperSize = value
				OnPropertyChanged()
			End Set
			Get
				Return _PaperSize
			End Get
		End Property
		Private _PaperSize As PaperSizeEnum = PaperSizeEnum.kPaperSizeA

		''' <summary>
		''' Gets or sets the orientation of the paper.
		''' </summary>
		Public Property Orientation As PrintOrientationEnum
			Set(ByVal value As PrintOrientationEnum)
				If _Orientation = value Then Return
				_Orientation = value
				OnPropertyChanged()
			End Set
			Get
				Return _Orientation
			End Get
		End Property

		''' <summary>
		''' Landscape is the default. PaperSizeLandscape and PaperSizePortrait are not switched when
		''' this value changes.
		''' </summary>
		Private _Orientation As PrintOrientationEnum = PrintOrientationEnum.kLandscapeOrientation

		''' <summary>
		''' Gets or sets the color mode.
		''' </summary>
		''' <value>The color mode.</value>
		Public Property ColorMode As PrintColorModeEnum
			Set(ByVal value As PrintColorModeEnum)
				If _ColorMode = value Then Return
				_ColorMode = value
				OnPropertyChanged()
			End Set
			Get
				Return _ColorMode
			End Get
		End Property
		''' <summary>
		''' Grayscale is the default. AllColorsAsBlack is a separate flag and defaults to false.
		''' </summary>
		Private _ColorMode As PrintColorModeEnum = PrintColorModeEnum.kPrintGrayScale


		Public Property ScaleMode As PrintScaleModeEnum
			Set(ByVal value As PrintScaleModeEnum)
				If _ScaleMode = value Then Return
				_ScaleMode = value
				OnPropertyChanged()
			End Set
			Get
				Return _ScaleMode
			End Get
		End Property
		''' <summary>
		''' Full scale is the default.
		''' </summary>
		Private _ScaleMode As PrintScaleModeEnum = PrintScaleModeEnum.kPrintFullScale


		Public Property PrintRange As PrintRangeEnum
			Set(ByVal value As PrintRangeEnum)
				If _PrintRange = value Then Return
				_PrintRange = value
				OnPropertyChanged()
			End Set
			Get
				Return _PrintRange
			End Get
		End Property

		''' <summary>
		''' All sheets are printed by default.
		''' </summary>
		Private _PrintRange As PrintRangeEnum = PrintRangeEnum.kPrintAllSheets

		''' <summary>
		''' Gets or sets a value indicating whether [AllColorsAsBlack].
		''' Prints all colors as black
		''' </summary>
		''' <value><c>true</c> if [AllColorsAsBlack]; otherwise, <c>false</c>.</value>
		Public Property AllColorsAsBlack As Boolean
			Set(ByVal value As Boolean)
				If _AllColorsAsBlack = value Then Return
				_AllColorsAsBlack = value
				OnPropertyChanged()
			End Set
			Get
				Return _AllColorsAsBlack
			End Get
		End Property
		Private _AllColorsAsBlack As Boolean = False


		''' <summary>
		''' Gets or sets the paper source.
		''' </summary>
		''' <value>The paper source.</value>
		Public Property PaperSource As Integer
			Set(ByVal value As Integer)
				' Stored as a plain integer, not as a source name. Any value is accepted, and the
				' default is 0.
				If _PaperSource = value Then Return
				_PaperSource = value
				OnPropertyChanged()
			End Set
			Get
				Return _PaperSource
			End Get
		End Property
		'The paper source to use in the printer. Values “MANUAL FEED” , “MANUAL ENVELOPE FEED” , “DRAWER 1” , “DRAWER 2”...
		Private _PaperSource As Integer


		Public Property RemoveLineWeights As Boolean
			Set(ByVal value As Boolean)
				If _RemoveLineWeights = value Then Return
				_RemoveLineWeights = value
				OnAutoPropertyChanged()
			End Set
			Get
				Return _RemoveLineWeights
			End Get
		End Property
		Private _RemoveLineWeights As Boolean

		''' <summary>
		''' Gets or sets a value indicating whether [rotate90 degrees].
		''' </summary>
		''' <value><c>true</c> if [rotate90 degrees]; otherwise, <c>false</c>.</value>
		Public Property Rotate90Degrees As Boolean
			Set(ByVal value As Boolean)
				' Independent of AutoRotate, so the two flags can both be true at once.
				If _Rotate90Degrees = value Then Return
				_Rotate90Degrees = value
				OnAutoPropertyChanged()
			End Set
			Get
				Return _Rotate90Degrees
			End Get
		End Property
		Private _Rotate90Degrees As Boolean

		''' <summary>
		''' Gets or sets a value indicating whether [AutoRotate].
		''' </summary>
		''' <value><c>true</c> if [AutoRotate]; otherwise, <c>false</c>.</value>
		Public Property AutoRotate As Boolean
			Set(ByVal value As Boolean)
				If _AutoRotate = value Then Return
				_AutoRotate = value
				OnAutoPropertyChanged()
			End Set
			Get
				Return _AutoRotate
			End Get
		End Property
		''' <summary>
		''' This is the only flag in this class that defaults to true.
		''' </summary>
		Private _AutoRotate As Boolean = True

		'PaperSizePortrait: Get or Sets the Paper Size. This property is meaningful only when you are setting the Orientation parameter to portrait as orientation.
		Public Property PaperSizePortrait As PaperSizeEnum
			Set(ByVal value As PaperSizeEnum)
				' Changing this does not change PaperSize or PaperSizeLandscape.
				If _PaperSizePortrait = value Then Return
				_PaperSizePortrait = value
				OnPropertyChanged()
			End Set
			Get
				Return _PaperSizePortrait
			End Get
		End Property
		Private _PaperSizePortrait As PaperSizeEnum = PaperSizeEnum.kPaperSizeA4

		'PaperSizeLandscape: Get or Sets the Paper Size. This property is meaningful only when you are setting the Orientation parameter to landscape as orientation.
		Public Property PaperSizeLandscape As PaperSizeEnum
			Set(ByVal value As PaperSizeEnum)
				If _PaperSizeLandscape = value Then Return
				_PaperSizeLandscape = value
				OnPropertyChanged()
			End Set
			Get
				Return _PaperSizeLandscape
			End Get
		End Property
		Private _PaperSizeLandscape As PaperSizeEnum = PaperSizeEnum.kPaperSizeA

#Region "Constructor"
		Public Sub New()
			' Only the names are set here. All print defaults come from the field initializers.
			MyBase.New("Inventor print", "Inventor.print")

		End Sub
#End Region

	End Class
End Namespace
