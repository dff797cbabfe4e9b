' Stand-in for the CAD program's API: the open documents. Opening a file gives a part, assembly,
' drawing or presentation document by its extension; its state comes from the side store (see
' DocumentStore) or, for a file the stand-in never saved, from the file itself (name, dates, kind).

Imports System.IO

Namespace Inventor

	Public Class Documents
		Inherits ItemCollection(Of Document)

		Friend ReadOnly Session As Session
		''' <summary>Documents opened visible, in order; the last one still open is the active one.</summary>
		Private ReadOnly _visible As New List(Of Document)

		Friend Sub New(session As Session)
			Me.Session = session
		End Sub

		Friend ReadOnly Property Active As Document
			Get
				Return _visible.LastOrDefault(Function(x) List.Contains(x))
			End Get
		End Property

		''' <summary>Opens the file, or returns it when it is open already.</summary>
		Public Function Open(fullFileName As String, Optional openVisible As Boolean = True) As Document
			Dim document = Find(fullFileName)
			If document Is Nothing Then
				If Not System.IO.File.Exists(fullFileName) Then Throw New FileNotFoundException("File not found.", fullFileName)
				document = Document.Load(Session, Path.GetFullPath(fullFileName))
				List.Add(document)
			End If
			If openVisible Then
				_visible.Remove(document)
				_visible.Add(document)
			End If
			Return document
		End Function

		''' <summary>Opens with options (e.g. "FastOpen"); the document keeps them.</summary>
		Public Function OpenWithOptions(fullFileName As String, options As NameValueMap, Optional openVisible As Boolean = True) As Document
			Dim document = Open(fullFileName, openVisible)
			document.OpenOptions = options
			Return document
		End Function

		''' <summary>Closes every document without saving; with unreferencedOnly, those no open document refers to.</summary>
		Public Sub CloseAll(Optional unreferencedOnly As Boolean = False)
			For Each document In List.ToList()
				If unreferencedOnly AndAlso List.Any(Function(x) x IsNot document AndAlso x.ReferencedFileNames.Any(Function(n) SamePath(n, document.FullFileName))) Then Continue For
				document.Close(True)
			Next
		End Sub

		Friend Function Find(fullFileName As String) As Document
			Return List.FirstOrDefault(Function(x) SamePath(x.FullFileName, fullFileName))
		End Function

		''' <summary>An open document for a referenced file, opened unseen when needed; Nothing for a missing file.</summary>
		Friend Function Reference(fullFileName As String) As Document
			If Find(fullFileName) Is Nothing AndAlso Not System.IO.File.Exists(fullFileName) Then Return Nothing
			Return Open(fullFileName, False)
		End Function

		Friend Sub Remove(document As Document)
			List.Remove(document)
			_visible.Remove(document)
		End Sub

		Friend Shared Function SamePath(a As String, b As String) As Boolean
			Return String.Equals(a, b, StringComparison.OrdinalIgnoreCase)
		End Function

		Friend Overrides Function Matches(entry As Document, name As String) As Boolean
			Return SamePath(entry.FullFileName, name) OrElse SamePath(entry.DisplayName, name)
		End Function

	End Class

	''' <summary>The documents a document refers to.</summary>
	Public Class DocumentsEnumerator
		Inherits ItemCollection(Of Document)

		Friend Sub New(documents As IEnumerable(Of Document))
			List.AddRange(documents)
		End Sub

		Friend Overrides Function Matches(entry As Document, name As String) As Boolean
			Return Documents.SamePath(entry.FullFileName, name)
		End Function

	End Class

	Public Interface _Document
		ReadOnly Property FullFileName As String
		Sub Save()
		Sub Close(Optional skipSave As Boolean = False)
	End Interface

	Public Class Document
		Implements _Document

		Friend ReadOnly Session As Session
		Friend Store As DocumentStore
		Friend OpenOptions As NameValueMap
		Friend Dirty As Boolean
		Friend ThumbnailSaveOption As ThumbnailSaveOptionEnum
		Private _fullFileName As String
		Private ReadOnly _propertySets As PropertySets
		Private ReadOnly _selectSet As New SelectSet()
		Private _componentDefinition As ComponentDefinition

		Friend Const SheetMetalSubType As String = "{9C464203-9BAE-11D3-8BAD-0060B0CE6BB4}"
		Private Const PartSubType As String = "{047E1E4C-0B5E-4659-BE7C-6E6EE3F43F61}"
		Private Const AssemblySubType As String = "{BC0A739B-88D2-4BCA-87F1-422C6F3FCB42}"
		Private Const DrawingSubType As String = "{2DC976EC-96E5-4614-9501-514F668F9979}"
		Private Const PresentationSubType As String = "{A708EC06-83AA-4D9F-A43D-D6A1F6CEFEE5}"

		Friend Sub New(session As Session, fullFileName As String, store As DocumentStore)
			Me.Session = session
			_fullFileName = fullFileName
			Me.Store = store
			_propertySets = New PropertySets(Me)
			Dim kind = DefaultSubType(DocumentType)
			_propertySets.AddStandardSets(fullFileName, kind.subType, kind.name)
			_propertySets.FromStore(store.PropertySets)
			If String.IsNullOrEmpty(store.InternalName) Then store.InternalName = Guid.NewGuid().ToString("B").ToUpperInvariant()
		End Sub

		''' <summary>The document for a file, by its extension, with the file's stored state or its defaults.</summary>
		Friend Shared Function Load(session As Session, fullFileName As String) As Document
			Dim store = If(DocumentStore.Load(fullFileName), New DocumentStore())
			Select Case TypeOfFile(fullFileName)
				Case DocumentTypeEnum.kPartDocumentObject : Return New PartDocument(session, fullFileName, store)
				Case DocumentTypeEnum.kAssemblyDocumentObject : Return New AssemblyDocument(session, fullFileName, store)
				Case DocumentTypeEnum.kDrawingDocumentObject : Return New DrawingDocument(session, fullFileName, store)
				Case DocumentTypeEnum.kPresentationDocumentObject : Return New PresentationDocument(session, fullFileName, store)
				Case Else : Throw New NotSupportedException($"Cannot open '{fullFileName}': not a part, assembly, drawing or presentation.")
			End Select
		End Function

		Friend Shared Function TypeOfFile(fullFileName As String) As DocumentTypeEnum
			Select Case Path.GetExtension(fullFileName).ToLowerInvariant()
				Case ".ipt" : Return DocumentTypeEnum.kPartDocumentObject
				Case ".iam" : Return DocumentTypeEnum.kAssemblyDocumentObject
				Case ".idw", ".dwg" : Return DocumentTypeEnum.kDrawingDocumentObject
				Case ".ipn" : Return DocumentTypeEnum.kPresentationDocumentObject
				Case Else : Return DocumentTypeEnum.kUnknownDocumentObject
			End Select
		End Function

		Private Shared Function DefaultSubType(type As DocumentTypeEnum) As (subType As String, name As String)
			Select Case type
				Case DocumentTypeEnum.kPartDocumentObject : Return (PartSubType, "Modeling")
				Case DocumentTypeEnum.kAssemblyDocumentObject : Return (AssemblySubType, "Assembly")
				Case DocumentTypeEnum.kDrawingDocumentObject : Return (DrawingSubType, "Drawing")
				Case Else : Return (PresentationSubType, "Presentation")
			End Select
		End Function

#Region "Identity"

		Public ReadOnly Property FullFileName As String Implements _Document.FullFileName
			Get
				Return _fullFileName
			End Get
		End Property

		Public ReadOnly Property FullDocumentName As String
			Get
				Return _fullFileName
			End Get
		End Property

		Public ReadOnly Property DisplayName As String
			Get
				Return Path.GetFileName(_fullFileName)
			End Get
		End Property

		Public ReadOnly Property InternalName As String
			Get
				Return Store.InternalName
			End Get
		End Property

		Public ReadOnly Property DocumentType As DocumentTypeEnum
			Get
				Return TypeOfFile(_fullFileName)
			End Get
		End Property

		''' <summary>The kind within the type, kept as the design tracking property "Document SubType".</summary>
		Public ReadOnly Property SubType As String
			Get
				Return CStr(PropertySets.Item(Global.Inventor.PropertySets.DesignTrackingId).ItemByPropId(Global.Inventor.PropertySets.DocumentSubTypePropId).Value)
			End Get
		End Property

		Public ReadOnly Property PropertySets As PropertySets
			Get
				Return _propertySets
			End Get
		End Property

		Public ReadOnly Property SelectSet As SelectSet
			Get
				Return _selectSet
			End Get
		End Property

		Public ReadOnly Property FileSaveCounter As Integer
			Get
				Return Store.SaveCounter
			End Get
		End Property

		Public ReadOnly Property SoftwareVersionSaved As SoftwareVersion
			Get
				Return New SoftwareVersion(Store.SavedMajorVersion)
			End Get
		End Property

#End Region

#Region "Contents"

		Public ReadOnly Property ComponentDefinition As ComponentDefinition
			Get
				If _componentDefinition Is Nothing Then _componentDefinition = CreateComponentDefinition()
				Return _componentDefinition
			End Get
		End Property

		''' <summary>Parts and assemblies have a definition; drawings and presentations none.</summary>
		Friend Overridable Function CreateComponentDefinition() As ComponentDefinition
			Return Nothing
		End Function

		''' <summary>The files the document refers to.</summary>
		Friend Overridable Function ReferencedFileNames() As IEnumerable(Of String)
			Return Store.References
		End Function

		Public ReadOnly Property ReferencedFiles As DocumentsEnumerator
			Get
				Return New DocumentsEnumerator(ReferencedFileNames().Select(Function(x) Session.Documents.Reference(x)).Where(Function(x) x IsNot Nothing))
			End Get
		End Property

		Public ReadOnly Property ReferencedOLEFileDescriptors As ReferencedOLEFileDescriptors
			Get
				Return New ReferencedOLEFileDescriptors(Me)
			End Get
		End Property

		Public ReadOnly Property File As File
			Get
				Return New File(Session, _fullFileName)
			End Get
		End Property

#End Region

#Region "Model states"

		Private _modelStates As List(Of ModelState)

		''' <summary>Parts and assemblies have at least the primary model state.</summary>
		Friend ReadOnly Property ModelStateList As List(Of ModelState)
			Get
				If _modelStates Is Nothing Then
					_modelStates = Store.ModelStates.Select(Function(x) New ModelState(Me, x.Name, x.Properties)).ToList()
					If Not _modelStates.Any Then _modelStates.Add(New ModelState(Me, "[Primary]", Nothing))
				End If
				Return _modelStates
			End Get
		End Property

		Friend Property ActiveModelState As ModelState
			Get
				Return If(ModelStateList.FirstOrDefault(Function(x) x.Name = Store.ActiveModelState), ModelStateList.First())
			End Get
			Set(value As ModelState)
				Store.ActiveModelState = value.Name
			End Set
		End Property

		''' <summary>The values of the active model state when it is not the primary one; Nothing otherwise.</summary>
		Friend ReadOnly Property ActiveStateValues As Dictionary(Of String, Object)
			Get
				If DocumentType <> DocumentTypeEnum.kPartDocumentObject AndAlso DocumentType <> DocumentTypeEnum.kAssemblyDocumentObject Then Return Nothing
				Dim state = ActiveModelState
				Return If(state Is ModelStateList.First(), Nothing, state.Values)
			End Get
		End Property

#End Region

#Region "Saving and closing"

		Friend Sub MarkDirty()
			Dirty = True
		End Sub

		''' <summary>Writes the document's state to its side store and marks the file written.</summary>
		Public Sub Save() Implements _Document.Save
			' Only the side JSON store is written, and the file's last-write time is set to now.
			' The document file's own bytes stay as they were, unlike Inventor, which writes the
			' document itself to disk.
			WriteTo(_fullFileName, Store)
			Dirty = False
		End Sub

		''' <summary>
		''' Writes the file and its state under a new name. As a copy, the document stays on its own
		''' file; otherwise it becomes the new file.
		''' </summary>
		Public Sub SaveAs(fullFileName As String, saveCopyAs As Boolean)
			fullFileName = Path.GetFullPath(fullFileName)
			' The new file is a byte copy of the old file on disk, whatever the new extension, and
			' takes no in-memory changes; Inventor writes the document as it currently stands.
			' Saving under the same path skips the copy and only rewrites the side store.
			If Not Documents.SamePath(fullFileName, _fullFileName) Then System.IO.File.Copy(_fullFileName, fullFileName, True)
			Dim target = If(saveCopyAs, JsonClone(Store), Store)
			WriteTo(fullFileName, target)
			If Not saveCopyAs Then
				_fullFileName = fullFileName
				Dirty = False
			End If
		End Sub

		Friend Sub WriteTo(fullFileName As String, target As DocumentStore)
			target.SaveCounter += 1
			target.SavedMajorVersion = Session.Version.Major
			target.PropertySets = PropertySets.ToStore()
			If ComponentDefinition IsNot Nothing Then target.ModelStates = ModelStateList.Select(Function(x) x.ToStore()).ToList()
			System.IO.File.SetLastWriteTime(fullFileName, Date.Now)
			target.Save(fullFileName)
		End Sub

		Friend Shared Function JsonClone(store As DocumentStore) As DocumentStore
			Return Newtonsoft.Json.JsonConvert.DeserializeObject(Of DocumentStore)(Newtonsoft.Json.JsonConvert.SerializeObject(store))
		End Function

		''' <summary>Closes the document; unsaved changes are saved unless skipSave.</summary>
		Public Sub Close(Optional skipSave As Boolean = False) Implements _Document.Close
			If Not skipSave AndAlso Dirty Then Save()
			Session.Documents.Remove(Me)
		End Sub

		Public Sub SetThumbnailSaveOption(saveOption As ThumbnailSaveOptionEnum, Optional imageFullFileName As String = "")
			' imageFullFileName is ignored and no thumbnail is ever produced: only the option is
			' kept. In Inventor the option takes effect on the next save, and with the
			' import-from-file option the thumbnail image comes from that file.
			ThumbnailSaveOption = saveOption
		End Sub

#End Region

	End Class

	Public Class PartDocument
		Inherits Document

		Friend Sub New(session As Session, fullFileName As String, store As DocumentStore)
			MyBase.New(session, fullFileName, store)
		End Sub

		''' <summary>A sheet-metal part (by its subtype) has a sheet-metal definition.</summary>
		Friend Overrides Function CreateComponentDefinition() As ComponentDefinition
			If SubType = SheetMetalSubType Then Return New SheetMetalComponentDefinition(Me)
			Return New PartComponentDefinition(Me)
		End Function

		Public Shadows ReadOnly Property ComponentDefinition As PartComponentDefinition
			Get
				Return CType(MyBase.ComponentDefinition, PartComponentDefinition)
			End Get
		End Property

		Public ReadOnly Property MaterialAssets As AssetsEnumerator
			Get
				Return DocumentAssets.Materials(Me)
			End Get
		End Property

		Public ReadOnly Property AppearanceAssets As AssetsEnumerator
			Get
				Return DocumentAssets.Appearances(Me)
			End Get
		End Property

		Public ReadOnly Property Assets As AssetsEnumerator
			Get
				Return DocumentAssets.All(Me)
			End Get
		End Property

		''' <summary>The material asset the part's "Material" names; setting it renames the material.</summary>
		Public Property ActiveMaterial As Asset
			Get
				Dim name = DocumentAssets.MaterialName(Me)
				Return If(String.IsNullOrEmpty(name), Nothing, New MaterialAsset(Me, name))
			End Get
			Set(value As Asset)
				PropertySets.Item(Global.Inventor.PropertySets.DesignTrackingId).Item("Material").Value = value.DisplayName
			End Set
		End Property

		Public Property ActiveAppearance As Asset
			Get
				Return If(String.IsNullOrEmpty(Store.Appearance), Nothing, New Asset(Me, Store.Appearance, AssetTypeEnum.kAppearanceAssetType))
			End Get
			Set(value As Asset)
				Store.Appearance = value.DisplayName
				MarkDirty()
			End Set
		End Property

		''' <summary>The appearance shown, or the material's when none is set.</summary>
		Public ReadOnly Property ActiveRenderStyle As RenderStyle
			Get
				Return New RenderStyle(If(Store.Appearance, DocumentAssets.MaterialName(Me)))
			End Get
		End Property

		Public ReadOnly Property UnitsOfMeasure As UnitsOfMeasure
			Get
				Return New UnitsOfMeasure()
			End Get
		End Property

	End Class

	Public Class AssemblyDocument
		Inherits Document

		Friend Sub New(session As Session, fullFileName As String, store As DocumentStore)
			MyBase.New(session, fullFileName, store)
		End Sub

		Friend Overrides Function CreateComponentDefinition() As ComponentDefinition
			Return New AssemblyComponentDefinition(Me)
		End Function

		Public Shadows ReadOnly Property ComponentDefinition As AssemblyComponentDefinition
			Get
				Return CType(MyBase.ComponentDefinition, AssemblyComponentDefinition)
			End Get
		End Property

		Public ReadOnly Property MaterialAssets As AssetsEnumerator
			Get
				Return DocumentAssets.Materials(Me)
			End Get
		End Property

		Public ReadOnly Property Assets As AssetsEnumerator
			Get
				Return DocumentAssets.All(Me)
			End Get
		End Property

		''' <summary>The materials of the assembly's material assets, by name.</summary>
		Public ReadOnly Property Materials As Materials
			Get
				Return New Materials(DocumentAssets.Materials(Me).List.Select(Function(x) New Material(x.DisplayName)))
			End Get
		End Property

	End Class

	Public Class Materials
		Inherits ItemCollection(Of Material)

		Friend Sub New(materials As IEnumerable(Of Material))
			List.AddRange(materials)
		End Sub

		Friend Overrides Function Matches(entry As Material, name As String) As Boolean
			Return entry.Name = name
		End Function

	End Class

	Public Class PresentationDocument
		Inherits Document

		Friend Sub New(session As Session, fullFileName As String, store As DocumentStore)
			MyBase.New(session, fullFileName, store)
		End Sub

	End Class

	''' <summary>What is selected in a document; nothing is selected in the stand-in.</summary>
	Public Class SelectSet
		Inherits ItemCollection(Of Object)

		Friend Sub New()
		End Sub

		Friend Overrides Function Matches(entry As Object, name As String) As Boolean
			Return False
		End Function

	End Class

	''' <summary>A document's file and the files it refers to.</summary>
	Public Class File

		Private ReadOnly _session As Session

		Public ReadOnly Property FullFileName As String

		Friend Sub New(session As Session, fullFileName As String)
			_session = session
			Me.FullFileName = fullFileName
		End Sub

		Public ReadOnly Property ReferencedFileDescriptors As FileDescriptorsEnumerator
			Get
				Dim document = _session.Documents.Reference(FullFileName)
				Dim names = If(document Is Nothing, Enumerable.Empty(Of String)(), document.ReferencedFileNames())
				Return New FileDescriptorsEnumerator(names.Select(Function(x) New FileDescriptor(_session, x)))
			End Get
		End Property

	End Class

	Public Class FileDescriptorsEnumerator
		Inherits ItemCollection(Of FileDescriptor)

		Friend Sub New(descriptors As IEnumerable(Of FileDescriptor))
			List.AddRange(descriptors)
		End Sub

		Friend Overrides Function Matches(entry As FileDescriptor, name As String) As Boolean
			Return Documents.SamePath(entry.FullFileName, name)
		End Function

	End Class

	''' <summary>A reference to a file; ReferencedFile is Nothing when the file is missing.</summary>
	Public Class FileDescriptor

		Private ReadOnly _session As Session

		Public ReadOnly Property FullFileName As String

		Friend Sub New(session As Session, fullFileName As String)
			_session = session
			Me.FullFileName = fullFileName
		End Sub

		Public ReadOnly Property ReferencedFile As File
			Get
				Return If(System.IO.File.Exists(FullFileName), New File(_session, FullFileName), Nothing)
			End Get
		End Property

		Public ReadOnly Property DocumentType As DocumentTypeEnum
			Get
				Return Document.TypeOfFile(FullFileName)
			End Get
		End Property

	End Class

	Public Class ReferencedOLEFileDescriptors
		Inherits ItemCollection(Of ReferencedOLEFileDescriptor)

		Friend Sub New(document As Document)
			List.AddRange(document.Store.OleReferences.Select(Function(x) New ReferencedOLEFileDescriptor(document, x)))
		End Sub

		Friend Overrides Function Matches(entry As ReferencedOLEFileDescriptor, name As String) As Boolean
			Return Documents.SamePath(entry.FullFileName, name)
		End Function

	End Class

	''' <summary>A file linked into a document.</summary>
	Public Class ReferencedOLEFileDescriptor

		Private ReadOnly _document As Document

		Public ReadOnly Property FullFileName As String

		Friend Sub New(document As Document, fullFileName As String)
			_document = document
			Me.FullFileName = fullFileName
		End Sub

		Public ReadOnly Property DisplayName As String
			Get
				Return Path.GetFileName(FullFileName)
			End Get
		End Property

		Public ReadOnly Property OLEDocumentType As OLEDocumentTypeEnum
			Get
				' Every descriptor reports a link in this stub. In Inventor an embedded file
				' reports the embedding type instead, so code that branches on this value only
				' ever sees the link case here.
				Return OLEDocumentTypeEnum.kOLEDocumentLinkObject
			End Get
		End Property

		''' <summary>Nothing opens here: there is no program to show the file.</summary>
		Public Sub Activate(verb As OLEVerbEnum, ByRef result As Object)
		End Sub

		Public Sub Delete()
			_document.Store.OleReferences.RemoveAll(Function(x) Documents.SamePath(x, FullFileName))
			_document.MarkDirty()
		End Sub

	End Class

End Namespace
