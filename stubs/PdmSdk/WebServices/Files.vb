' Stand-in for the PDM system's server/web services: the data classes of files, folders, links and file associations.
Namespace Autodesk.Connectivity.WebServices

	Public Enum FileClassification
		None = 0
		DesignDocument = 1
		DesignVisualization = 2
		DesignRepresentation = 3
		ConfigurationFactory = 4
		ConfigurationMember = 5
		DesignSubstitute = 6
	End Enum

	<Flags>
	Public Enum FileAssociationTypeEnum
		None = 0
		Dependency = 1
		Attachment = 2
		All = 3
	End Enum

	Public Enum AssociationType
		Dependency = 1
		Attachment = 2
	End Enum

	''' <summary>Which versions of the related files an association lookup follows.</summary>
	Public Enum FileAssocAlg
		None = 0
		LatestConsumable = 1
		LatestTip = 2
	End Enum

	Public Enum CheckoutFileOptions
		None = 0
		Master = 1
	End Enum

	Public Enum EntPersistOpt
		Latest = 0
		Iteration = 1
	End Enum

	''' <summary>Lifecycle facts of a file, item, folder or custom object.</summary>
	Public Class EntLfCyc
		Public Property LfCycDefId As Long
		Public Property LfCycStateId As Long
		Public Property LfCycStateName As String
		Public Property Obsolete As Boolean
		Public Property Released As Boolean
	End Class

	''' <summary>Revision facts of a file.</summary>
	Public Class FileRev
		Public Property RevId As Long
		Public Property Label As String
		Public Property RevDefId As Long
	End Class

	''' <summary>A category assigned to an entity.</summary>
	Public Class CatInfo
		Public Property CatId As Long
		Public Property CatName As String
	End Class

	''' <summary>One version of a file; Id is the version's id, MasterId the file's.</summary>
	Public Class File
		Public Property Id As Long
		Public Property MasterId As Long
		Public Property Name As String
		Public Property FolderId As Long
		Public Property VerNum As Integer
		Public Property Comm As String
		Public Property CreateUserName As String
		Public Property ModDate As DateTime
		Public Property FileSize As Long
		Public Property Cksum As Integer
		Public Property CheckedOut As Boolean
		Public Property CkOutUserId As Long
		Public Property FileClass As FileClassification
		Public Property Hidden As Boolean
		Public Property Locked As Boolean
		Public Property Cat As CatInfo
		Public Property FileLfCyc As EntLfCyc
		Public Property FileRev As FileRev
	End Class

	Public Class Folder
		Public Property Id As Long
		Public Property Name As String
		Public Property FullName As String
		Public Property ParId As Long
		Public Property IsLib As Boolean
		Public Property CreateUserName As String
		Public Property Locked As Boolean
		Public Property Cat As CatInfo
		Public Property LfCyc As EntLfCyc
		''' <summary>The id of the folder's lifecycle definition; 0 for a folder without one.</summary>
		<Newtonsoft.Json.JsonIgnore>
		Public ReadOnly Property FldLfCycId As Long
			Get
				Return If(LfCyc?.LfCycDefId, 0L)
			End Get
		End Property
		''' <summary>The id of the folder's lifecycle state; 0 for a folder without a lifecycle.</summary>
		<Newtonsoft.Json.JsonIgnore>
		Public ReadOnly Property LfCycStateId As Long
			Get
				Return If(LfCyc?.LfCycStateId, 0L)
			End Get
		End Property
	End Class

	Public Class FolderArray
		Public Property Folders As Folder()
	End Class

	Public Class FileArray
		Public Property Files As File()
	End Class

	''' <summary>A ticket naming content held by the server: an upload or a download.</summary>
	Public Class ByteArray
		Public Property Bytes As Byte()
	End Class

	Public Class StringArray
		Public Property Items As String()
	End Class

	''' <summary>A parent-child association between two file versions, by id.</summary>
	Public Class FileAssocLite
		Public Property Id As Long
		Public Property ParFileId As Long
		Public Property CldFileId As Long
		Public Property Typ As AssociationType
		Public Property RefId As String
		Public Property Source As String
		Public Property ExpectedVaultPath As String
	End Class

	''' <summary>An association given to a check-in.</summary>
	Public Class FileAssocParam
		Public Property CldFileId As Long
		Public Property Typ As AssociationType
		Public Property RefId As String
		Public Property Source As String
		Public Property ExpectedVaultPath As String
	End Class

	''' <summary>An association with both file versions.</summary>
	Public Class FileAssoc
		Public Property Id As Long
		Public Property ParFile As File
		Public Property CldFile As File
		Public Property Typ As AssociationType
		Public Property RefId As String
		Public Property Source As String
		Public Property ExpectedVaultPath As String
	End Class

	Public Class FileAssocArray
		Public Property FileAssocs As FileAssoc()
	End Class

	''' <summary>A link from a folder, change order or custom object to another entity.</summary>
	Public Class Lnk
		Public Property Id As Long
		Public Property ParentId As Long
		Public Property ParEntClsId As String
		Public Property ToEntId As Long
		Public Property ToEntClsId As String
		Public Property ToName As String
	End Class

	''' <summary>A property value a file's content reports, to be written back on check-in.</summary>
	Public Class CompProp
		Public Property PropDefId As Long
		Public Property EntClassId As String
		Public Property Moniker As String
		Public Property CreateNew As Boolean
		Public Property Val As Object
	End Class

	Public Class PropWriteReq
		Public Property Moniker As String
		Public Property CanCreate As Boolean
		Public Property Val As Object
	End Class

	Public Class PropWriteRequests
		Public Property Requests As PropWriteReq()
	End Class

	Public Class PropWriteResults
		Public Property Moniker As String()
	End Class

End Namespace
