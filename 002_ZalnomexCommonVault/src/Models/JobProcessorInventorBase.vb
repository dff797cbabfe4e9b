' Shared settings for jobs that run through Inventor: whether to use Inventor, fast open, and
' which file version to gather. Each property is Overridable, so a subclass can replace its
' accessors. The constructor starts the gathering option at Latest.
Imports System
Imports System.Xml.Serialization
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency

Namespace Models

	Public MustInherit Class JobProcessorInventorBase
		Inherits JobProcessorBase

#Region "Properties"

		Public Overridable Property UseInventor As Boolean
			Set(ByVal value As Boolean)
				If _UseInventor = value Then Return
				_UseInventor = value
				OnAutoPropertyChanged()
			End Set
			Get
				Return _UseInventor
			End Get
		End Property
		Private _UseInventor As Boolean


		Public Overridable Property FastOpen As Boolean
			Set(ByVal value As Boolean)
				If _FastOpen = value Then Return
				_FastOpen = value
				OnAutoPropertyChanged()
			End Set
			Get
				Return _FastOpen
			End Get
		End Property
		Private _FastOpen As Boolean


		''' <summary>
		''' Unlike the two flags above, this setter calls OnPropertyChanged rather than
		''' OnAutoPropertyChanged.
		''' </summary>
		Public Overridable Property VersionGatheringOption As VersionGatheringOption
			Set(ByVal value As VersionGatheringOption)
				If _VersionGatheringOption = value Then Return
				_VersionGatheringOption = value
				OnPropertyChanged()
			End Set
			Get
				Return _VersionGatheringOption
			End Get
		End Property
		Private _VersionGatheringOption As VersionGatheringOption

#End Region


#Region "Constructor"
		Public Sub New(ByVal name As String, ByVal jobName As String)
			MyBase.New(name, jobName)

			' The default is set through the setter, so any override of VersionGatheringOption in
			' a subclass runs during construction.
			VersionGatheringOption = VersionGatheringOption.Latest
		End Sub
#End Region

	End Class
End Namespace
