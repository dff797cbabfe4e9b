Imports System
Imports System.Collections.ObjectModel
Imports System.Xml.Serialization
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency
Imports Zalnomex.Common.Vault.Enums

Namespace Models

	''' <summary>
	''' Settings for running iLogic rules. The rule and directory lists are string collections that
	''' are edited in place.
	''' </summary>
	Public Class JobProcessorInventoriLogic
		Inherits JobProcessorInventorBase


#Region "Properties"

		<XmlElement>
	 Public Property CheckOutAndInFile As Boolean
			Set(ByVal value As Boolean)
				If _CheckOutAndInFile = value Then Return
				_CheckOutAndInFile = value
				OnAutoPropertyChanged()
			End Set
			Get
				Return _CheckOutAndInFile
			End Get
		End Property
		Private _CheckOutAndInFile As Boolean


		''' <summary>
		''' Replacing this collection raises no property change notice. Edits to it show up only
		''' through the collection's own events.
		''' </summary>
		<XmlArrayItem("ExternalRuleDirectories")>
		Public Property ExternalRuleDirectories As ObservableCollection(Of String) = New ObservableCollection(Of String)


		Public Property AddInsDirectory As String
			Set(ByVal value As String)
				If String.Equals(_AddInsDirectory, value) Then Return
				_AddInsDirectory = value
				OnAutoPropertyChanged()
			End Set
			Get
				Return _AddInsDirectory
			End Get
		End Property
		Private _AddInsDirectory As String

		''' <summary>
		''' Gets or sets the LogLevel.
		''' </summary>
		''' <value>The LogLevel.</value>
		Public Property LogLevel As iLogicLogLevel
			Set(ByVal value As iLogicLogLevel)
				If _LogLevel = value Then Return
				_LogLevel = value
				OnPropertyChanged()
			End Set
			Get
				Return _LogLevel
			End Get
		End Property
		''' <summary>
		''' This default comes from the field initializer, so no notice is raised for it.
		''' </summary>
		Private _LogLevel As iLogicLogLevel = iLogicLogLevel.Default

		<XmlArrayItem("ExternalRules")>
		Public Property ExternalRules As ObservableCollection(Of String) = New ObservableCollection(Of String)

		''' <summary>
		''' Gets or sets the internal rule options.
		''' </summary>
		''' <value>The internal rule options.</value>
		Public Property InternalRuleOption As iLogicInternalRuleOption
			Set(ByVal value As iLogicInternalRuleOption)
				If _InternalRuleOption = value Then Return
				_InternalRuleOption = value
				OnPropertyChanged()
			End Set
			Get
				Return _InternalRuleOption
			End Get
		End Property
		''' <summary>
		''' Starts as None. InternalRules is a separate list and keeps its contents whatever this
		''' option is set to.
		''' </summary>
		Private _InternalRuleOption As iLogicInternalRuleOption = iLogicInternalRuleOption.None

		<XmlArrayItem("InternalRules")>
		Public Property InternalRules As ObservableCollection(Of String) = New ObservableCollection(Of String)

		Public Property BreakForDebug As Boolean
			Set(ByVal value As Boolean)
				If _BreakForDebug = value Then Return
				_BreakForDebug = value
				OnAutoPropertyChanged()
			End Set
			Get
				Return _BreakForDebug
			End Get
		End Property
		Private _BreakForDebug As Boolean

		''' <summary>
		''' Gets or sets a string describing which iLogic rules is to run on the CAD file during export.
		''' This string corresponds to what would be put in the content pane of an iLogic job in the job queue.
		''' </summary>
		''' <value>The run rules on file.</value>
		Public Property RunRulesOnFile As String
			Set(ByVal value As String)
				' String.Equals treats two Nothing values as equal, so clearing an empty value
				' raises no notice.
				If String.Equals(_RunRulesOnFile, value) Then Return
				_RunRulesOnFile = value
				OnAutoPropertyChanged()
			End Set
			Get
				Return _RunRulesOnFile
			End Get
		End Property
		Private _RunRulesOnFile As String
#End Region

#Region "Constructor"
		Public Sub New()
			' Only the names are set here. Every other option keeps its field default.
			MyBase.New("Inventor iLogic", "Inventor.iLogic")

		End Sub
#End Region

	End Class
End Namespace
