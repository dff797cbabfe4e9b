' Stand-in for the CAD program's API: the application, the server and the apprentice component. The
' CAD program is not rebuilt; each host keeps a session of open documents and answers the calls the
' project makes on documents, add-ins and options.

Imports System.IO
Imports System.Runtime.InteropServices

Namespace Inventor

	''' <summary>What the application and the server share: their open documents, add-ins and helpers.</summary>
	Friend Class Session
		Public ReadOnly Documents As Documents
		Public ReadOnly ApplicationAddIns As ApplicationAddIns
		Public ReadOnly TransientObjects As New TransientObjects()
		Public ReadOnly FileManager As New FileManager()
		Public ReadOnly DesignProjectManager As New DesignProjectManager()
		''' <summary>The application that owns the session; Nothing for the server.</summary>
		Public ReadOnly Application As Application

		Public Sub New(application As Application)
			Me.Application = application
			Documents = New Documents(Me)
			ApplicationAddIns = New ApplicationAddIns()
		End Sub

		''' <summary>The major version the stand-in saves documents with: its own assembly version.</summary>
		Public Shared ReadOnly Property Version As SoftwareVersion
			Get
				Return New SoftwareVersion(GetType(Session).Assembly.GetName().Version.Major)
			End Get
		End Property
	End Class

	''' <summary>The full application; CreateObject / GetTypeFromProgID find it by its ProgId.</summary>
	<ProgId("Inventor.Application")>
	Public Class Application

		Friend ReadOnly Session As Session
		Private ReadOnly _commandManager As CommandManager
		Private ReadOnly _userInterfaceManager As New UserInterfaceManager()
		Private ReadOnly _views As New Dictionary(Of Document, View)

		Public Sub New()
			Session = New Session(Me)
			_commandManager = New CommandManager(Me)
			AssetLibraries.List.AddRange({ActiveMaterialLibrary, ActiveAppearanceLibrary})
		End Sub

		Public ReadOnly Property Documents As Documents
			Get
				Return Session.Documents
			End Get
		End Property

		Public ReadOnly Property ApplicationAddIns As ApplicationAddIns
			Get
				Return Session.ApplicationAddIns
			End Get
		End Property

		Public ReadOnly Property TransientObjects As TransientObjects
			Get
				Return Session.TransientObjects
			End Get
		End Property

		Public ReadOnly Property FileManager As FileManager
			Get
				Return Session.FileManager
			End Get
		End Property

		Public ReadOnly Property DesignProjectManager As DesignProjectManager
			Get
				Return Session.DesignProjectManager
			End Get
		End Property

		Public ReadOnly Property SoftwareVersion As SoftwareVersion
			Get
				Return Session.Version
			End Get
		End Property

		Public ReadOnly Property CommandManager As CommandManager
			Get
				Return _commandManager
			End Get
		End Property

		Public ReadOnly Property UserInterfaceManager As UserInterfaceManager
			Get
				Return _userInterfaceManager
			End Get
		End Property

		''' <summary>The document opened visible last that is still open.</summary>
		Public ReadOnly Property ActiveDocument As Document
			Get
				Return Session.Documents.Active
			End Get
		End Property

		Public ReadOnly Property ActiveDocumentType As DocumentTypeEnum
			Get
				Return If(ActiveDocument Is Nothing, DocumentTypeEnum.kUnknownDocumentObject, ActiveDocument.DocumentType)
			End Get
		End Property

		''' <summary>The view of the active document; one view per document, kept while it is open.</summary>
		Public ReadOnly Property ActiveView As View
			Get
				Dim document = ActiveDocument
				If document Is Nothing Then Return Nothing
				For Each closed In _views.Keys.Where(Function(x) Not Session.Documents.List.Contains(x)).ToList()
					_views.Remove(closed)
				Next
				If Not _views.ContainsKey(document) Then _views(document) = New View(Me, document)
				Return _views(document)
			End Get
		End Property

		Public Property Visible As Boolean
		Public Property SilentOperation As Boolean
		Public Property Width As Integer
		Public Property Height As Integer

		Public ReadOnly Property AssetLibraries As New AssetLibraries()
		Public ReadOnly Property ActiveMaterialLibrary As New AssetLibrary("Material Library")
		Public ReadOnly Property ActiveAppearanceLibrary As New AssetLibrary("Appearance Library")
		Public ReadOnly Property ContentCenter As New ContentCenter()
		Public ReadOnly Property TransientGeometry As New TransientGeometry()

		''' <summary>There is no main window here, so no handle.</summary>
		Public ReadOnly Property MainFrameHWND As Integer
			Get
				Return 0
			End Get
		End Property

	End Class

	''' <summary>The server the job processor hands over: documents without windows.</summary>
	Public Class InventorServer

		Friend ReadOnly Session As Session

		Public Sub New()
			Session = New Session(Nothing)
		End Sub

		Public ReadOnly Property Documents As Documents
			Get
				Return Session.Documents
			End Get
		End Property

		Public ReadOnly Property ApplicationAddIns As ApplicationAddIns
			Get
				Return Session.ApplicationAddIns
			End Get
		End Property

		Public ReadOnly Property TransientObjects As TransientObjects
			Get
				Return Session.TransientObjects
			End Get
		End Property

		Public ReadOnly Property FileManager As FileManager
			Get
				Return Session.FileManager
			End Get
		End Property

		Public ReadOnly Property DesignProjectManager As DesignProjectManager
			Get
				Return Session.DesignProjectManager
			End Get
		End Property

		Public ReadOnly Property SoftwareVersion As SoftwareVersion
			Get
				Return Session.Version
			End Get
		End Property

	End Class

	Public Class InventorServerObject
		Inherits InventorServer
	End Class

	''' <summary>Reads documents without a session of its own, for their properties.</summary>
	Public Class ApprenticeServerComponent

		Private ReadOnly _session As New Session(Nothing)

		Public Function Open(fullFileName As String) As ApprenticeServerDocument
			Return New ApprenticeServerDocument(_session.Documents.Open(fullFileName, False))
		End Function

		Public Sub Close()
			_session.Documents.CloseAll()
		End Sub

	End Class

	Public Class ApprenticeServerComponentClass
		Inherits ApprenticeServerComponent
	End Class

	Public Class ApprenticeServerDocument

		Private ReadOnly _document As Document

		Friend Sub New(document As Document)
			_document = document
		End Sub

		Public ReadOnly Property PropertySets As PropertySets
			Get
				Return _document.PropertySets
			End Get
		End Property

		Public ReadOnly Property ComponentDefinition As ComponentDefinition
			Get
				Return _document.ComponentDefinition
			End Get
		End Property

		Public Sub Close()
			_document.Close(True)
		End Sub

	End Class

	Public Class SoftwareVersion

		Public ReadOnly Property Major As Integer

		Friend Sub New(major As Integer)
			Me.Major = major
		End Sub

	End Class

	Public Class TransientObjects

		Friend Sub New()
		End Sub

		Public Function CreateNameValueMap() As NameValueMap
			Return New NameValueMap()
		End Function

		Public Function CreateObjectCollection() As ObjectCollection
			Return New ObjectCollection()
		End Function

		Public Function CreateTranslationContext() As TranslationContext
			Return New TranslationContext()
		End Function

		Public Function CreateDataMedium() As DataMedium
			Return New DataMedium()
		End Function

	End Class

	Public Class FileManager

		Friend Sub New()
		End Sub

		''' <summary>A DWG counts as the program's own when it was saved as such (its side store says so).</summary>
		Public Function IsInventorDWG(fullFileName As String) As Boolean
			If Not fullFileName.EndsWith(".dwg", StringComparison.OrdinalIgnoreCase) Then Return False
			Dim store = DocumentStore.Load(fullFileName)
			Return store IsNot Nothing AndAlso store.InventorDwg
		End Function

	End Class

	Public Class DesignProjectManager

		Friend Sub New()
			DesignProjects = New DesignProjects(Me)
		End Sub

		Public ReadOnly Property DesignProjects As DesignProjects

		Friend Property ActiveDesignProject As DesignProject

	End Class

	Public Class DesignProjects
		Inherits ItemCollection(Of DesignProject)

		Private ReadOnly _manager As DesignProjectManager

		Friend Sub New(manager As DesignProjectManager)
			_manager = manager
		End Sub

		''' <summary>Adds a project file that must exist; the same file is added once.</summary>
		Public Function AddExisting(fullFileName As String) As DesignProject
			If Not System.IO.File.Exists(fullFileName) Then Throw New FileNotFoundException("Project file not found.", fullFileName)
			Dim project = List.FirstOrDefault(Function(x) String.Equals(x.FullFileName, fullFileName, StringComparison.OrdinalIgnoreCase))
			If project Is Nothing Then
				project = New DesignProject(_manager, fullFileName)
				List.Add(project)
			End If
			Return project
		End Function

		Friend Overrides Function Matches(entry As DesignProject, name As String) As Boolean
			Return String.Equals(entry.FullFileName, name, StringComparison.OrdinalIgnoreCase)
		End Function

	End Class

	Public Class DesignProject

		Private ReadOnly _manager As DesignProjectManager

		Public ReadOnly Property FullFileName As String

		Friend Sub New(manager As DesignProjectManager, fullFileName As String)
			_manager = manager
			Me.FullFileName = fullFileName
		End Sub

		Public Sub Activate()
			_manager.ActiveDesignProject = Me
		End Sub

	End Class

End Namespace
