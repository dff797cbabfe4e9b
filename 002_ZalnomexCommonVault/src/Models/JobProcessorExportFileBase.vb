Imports System.Xml.Serialization
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency

Namespace Models

	''' <summary>
	''' Base class for the JobProcessorExport jobs
	''' </summary>
	Public MustInherit Class JobProcessorExportFileBase
		Inherits JobProcessorExportBase

		''' <summary>
		''' Gets or sets a value indicating the type of Inventor file gathering that is to take place.
		''' </summary>
		''' <value>The type of Inventor file gathering.</value>
		<XmlElement>
		 Public Property VersionGatheringOption As VersionGatheringOption

		''' <summary>
		''' Initializes a new instance of the <see cref="JobProcessorExportFileBase"/> class.
		''' </summary>
		''' <param name="name">The name.</param>
		''' <param name="jobName">Name of the job. This is the name that will show up in the Queue grid.</param>
		Public Sub New(ByVal name As String, ByVal jobName As String)
			' Both names go to the base unchanged.
			MyBase.New(name, jobName)

			' Set after the base constructor, so this default replaces anything the base assigned.
			' A new export starts on the latest version.
			VersionGatheringOption = VersionGatheringOption.Latest
		End Sub

	End Class
End Namespace
