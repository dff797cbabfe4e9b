' Stand-in for the PDM system's server/web services: the web-service interface, the extension point and the lifecycle-change events.
Imports Autodesk.Connectivity.Extensibility.Framework
Imports Autodesk.Connectivity.WebServicesTools
Imports System.Web.Services.Protocols
Imports System.Xml

Namespace Autodesk.Connectivity.WebServices

	''' <summary>What every web service offers: the manager it belongs to and the session it acts for.</summary>
	Public Interface IWebService
		ReadOnly Property WebServiceManager As WebServiceManager
		ReadOnly Property Session As Session
	End Interface

	''' <summary>
	''' A server extension. The host loads it and calls OnLoad once; there it adds its handlers to the
	''' shared event sets, e.g. DocumentServiceExtensions.UpdateFileLifecycleStateEvents.
	''' </summary>
	Public Interface IWebServiceExtension
		Sub OnLoad()
	End Interface

	''' <summary>
	''' A fault of the server, as the callers read it: the message, and a detail block sl:sldetail with the
	''' sl:errorcode and, for restrictions (error code 1092), sl:restrictions with one sl:restriction each.
	''' </summary>
	Public Class WebServiceException
		Inherits SoapException

		Private Const DetailNamespace As String = "urn:pdm-stand-in:fault"

		Public Sub New(message As String)
			MyBase.New(message, ServerFaultCode, "", BuildDetail("0", {}))
			Restrictions = New ExtensionRestriction() {}
		End Sub

		Public Sub New(restrictions As IEnumerable(Of ExtensionRestriction))
			MyBase.New("Restrictions: " & String.Join("; ", restrictions.Select(Function(r) r.ToString())), ServerFaultCode, "", BuildDetail("1092", restrictions))
			Me.Restrictions = restrictions.ToArray()
		End Sub

		Public ReadOnly Property Restrictions As ExtensionRestriction()

		Private Shared Function BuildDetail(errorCode As String, restrictions As IEnumerable(Of ExtensionRestriction)) As XmlNode
			Dim document As New XmlDocument
			Dim detail = document.CreateElement(DetailElementName.Name, DetailElementName.Namespace)
			Dim slDetail = detail.AppendChild(document.CreateElement("sl", "sldetail", DetailNamespace))
			slDetail.AppendChild(document.CreateElement("sl", "errorcode", DetailNamespace)).InnerText = errorCode
			Dim list = slDetail.AppendChild(document.CreateElement("sl", "restrictions", DetailNamespace))
			For Each restriction In restrictions
				Dim element = document.CreateElement("sl", "restriction", DetailNamespace)
				element.SetAttribute("code", DetailNamespace, "0")
				element.SetAttribute("object", DetailNamespace, restriction.ObjectName)
				element.SetAttribute("message", DetailNamespace, restriction.Message)
				list.AppendChild(element)
			Next
			Return detail
		End Function
	End Class

	''' <summary>The arguments of a command event; GetRestrictions handlers may stop the command.</summary>
	Public Class WebServiceCommandEventArgs
		Inherits EventArgs

		Friend ReadOnly Restrictions As New List(Of ExtensionRestriction)

		Public Sub AddRestriction(restriction As ExtensionRestriction)
			Restrictions.Add(restriction)
		End Sub
	End Class

	Public Class UpdateFileLifeCycleStateCommandEventArgs
		Inherits WebServiceCommandEventArgs
		Public Property FileMasterIds As Long()
		Public Property ToStateIds As Long()
		Public Property Comment As String
	End Class

	Public Class UpdateItemLifeCycleStateCommandEventArgs
		Inherits WebServiceCommandEventArgs
		Public Property ItemMasterIds As Long()
		Public Property ToStateIds As Long()
		Public Property Comment As String
	End Class

	Public Class UpdateCustomEntityLifeCycleStateCommandEventArgs
		Inherits WebServiceCommandEventArgs
		Public Property CustomEntityIds As Long()
		Public Property ToStateIds As Long()
		Public Property Comment As String
	End Class

	Public Class AddFileCommandEventArgs
		Inherits WebServiceCommandEventArgs
		Public Property FolderId As Long
		Public Property FileName As String
		Public Property Comment As String
	End Class

	Public Class CheckinFileCommandEventArgs
		Inherits WebServiceCommandEventArgs
		Public Property FileMasterId As Long
		Public Property NewFileName As String
		Public Property Comment As String
	End Class

	Public Class MoveFileCommandEventArgs
		Inherits WebServiceCommandEventArgs
		Public Property FileMasterId As Long
		Public Property DstFolderId As Long
	End Class

	''' <summary>
	''' The events of one command, raised by the service that runs it: GetRestrictions, then (if no
	''' handler added a restriction) Pre, the change itself, and Post. Handlers run in the order added.
	''' </summary>
	Public Class WebServiceCommandEvents(Of TArgs As WebServiceCommandEventArgs)

		Public Event GetRestrictions As EventHandler(Of TArgs)
		Public Event Pre As EventHandler(Of TArgs)
		Public Event Post As EventHandler(Of TArgs)

		Friend Function Run(Of TResult)(sender As IWebService, args As TArgs, change As Func(Of TResult)) As TResult
			RaiseEvent GetRestrictions(sender, args)
			If args.Restrictions.Any() Then Throw New WebServiceException(args.Restrictions)
			RaiseEvent Pre(sender, args)
			Dim result = change()
			RaiseEvent Post(sender, args)
			Return result
		End Function

	End Class

End Namespace
