' Stand-in for the PDM system's client SDK: the settings of file acquisition and relationship gathering.
Imports Autodesk.DataManagement.Client.Framework.Currency
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities

Namespace Autodesk.DataManagement.Client.Framework.Vault.Currency

	''' <summary>Which versions of related files are gathered: the latest, the ones recorded, or the latest of the same revision.</summary>
	Public Enum VersionGatheringOption
		[Default] = 0
		Latest = 1
		Actual = 2
		Revision = 3
	End Enum

End Namespace

Namespace Autodesk.DataManagement.Client.Framework.Vault.Settings

	''' <summary>Which files related to a file are gathered with it. All off by default.</summary>
	Public Class FileRelationshipGatheringSettings
		Public Property IncludeChildren As Boolean
		Public Property RecurseChildren As Boolean
		Public Property IncludeParents As Boolean
		Public Property RecurseParents As Boolean
		Public Property IncludeAttachments As Boolean
		Public Property IncludeLibraryContents As Boolean
		Public Property IncludeRelatedDocumentation As Boolean
		Public Property IncludeHiddenEntities As Boolean
		Public Property ReleaseBiased As Boolean
		Public Property DateBiased As Boolean
		Public Property VersionGatheringOption As VersionGatheringOption = VersionGatheringOption.Latest
	End Class

	''' <summary>
	''' What FileManager.AcquireFiles fetches: the files and folders added (a folder stands for the latest files
	''' below it), the files related to them as gathered by OptionsRelationshipGathering, where they go (their own
	''' local path, LocalPath, or the working folder) and what happens to local files already there.
	''' </summary>
	Public Class AcquireFilesSettings

		Public Enum AcquisitionOption
			None = 0
			Download = 1
			Checkout = 2
		End Enum

		Public Enum SyncWithRemoteSite
			Never = 0
			Always = 1
		End Enum

		Public Class AcquireFileResolutionOptions

			Public Enum OverwriteOptions
				''' <summary>A local file that exists is kept as it is.</summary>
				NoOverwrite = 0
				''' <summary>Every local file is written, read-only ones included.</summary>
				ForceOverwriteAll = 1
				''' <summary>A local file is written when it is older than the vault version (last written before it).</summary>
				OverwriteAllOlderLocalWorkingFilesWithLatestVersion = 2
			End Enum

			Public Property OverwriteOption As OverwriteOptions = OverwriteOptions.NoOverwrite
			Public Property SyncWithRemoteSiteSetting As SyncWithRemoteSite = SyncWithRemoteSite.Always
			Public ReadOnly Property UpdateReferencesModel As New UpdateReferencesModel
		End Class

		Public Class UpdateReferencesModel
			Public Property ForceUpdateOfTargetFilePaths As Boolean
		End Class

		Public Class RelationshipGatheringOptions
			Public ReadOnly Property FileRelationshipSettings As New FileRelationshipGatheringSettings
		End Class

		''' <summary>One entity to acquire, with its option and, for a file, an optional local path.</summary>
		Friend Class Entry
			Public Property Entity As IEntity
			Public Property [Option] As AcquisitionOption?
			Public Property LocalPath As FilePathAbsolute
		End Class

		Friend ReadOnly Entries As New List(Of Entry)

		Public Sub New(connection As Connection, useWorkingFolder As Boolean)
			Me.Connection = connection
			Me.UseWorkingFolder = useWorkingFolder
		End Sub

		Friend ReadOnly Property Connection As Connection
		Friend ReadOnly Property UseWorkingFolder As Boolean
		''' <summary>Where the files go when set; otherwise into the working folder (with useWorkingFolder) or the temp folder.</summary>
		Public Property LocalPath As FolderPathAbsolute
		Public Property DefaultAcquisitionOption As AcquisitionOption = AcquisitionOption.Download
		Public ReadOnly Property OptionsResolution As New AcquireFileResolutionOptions
		Public ReadOnly Property OptionsRelationshipGathering As New RelationshipGatheringOptions

		Public Sub AddFileToAcquire(file As FileIteration, [option] As AcquisitionOption, Optional localPath As FilePathAbsolute = Nothing)
			Entries.Add(New Entry With {.Entity = file, .Option = [option], .LocalPath = localPath})
		End Sub

		''' <summary>Adds a file or folder with the default option.</summary>
		Public Sub AddEntityToAcquire(entity As IEntity)
			Entries.Add(New Entry With {.Entity = entity})
		End Sub

		Public Sub AddEntityToAcquire(entities As IEnumerable(Of IEntity))
			For Each entity In entities
				AddEntityToAcquire(entity)
			Next
		End Sub

	End Class

End Namespace

Namespace Autodesk.DataManagement.Client.Framework.Vault.Results

	''' <summary>One file acquired: the version asked for, the version held after it (checked out when asked) and where it was written.</summary>
	Public Class FileAcquisitionResult

		Friend Sub New(file As FileIteration, newFileIteration As FileIteration, localPath As FilePathAbsolute)
			Me.File = file
			Me.NewFileIteration = newFileIteration
			Me.LocalPath = localPath
		End Sub

		Public ReadOnly Property File As FileIteration
		Public ReadOnly Property NewFileIteration As FileIteration
		Public ReadOnly Property LocalPath As FilePathAbsolute
	End Class

	Public Class AcquireFilesResults

		Friend Sub New(fileResults As IEnumerable(Of FileAcquisitionResult))
			Me.FileResults = fileResults.ToArray()
		End Sub

		Public ReadOnly Property FileResults As IEnumerable(Of FileAcquisitionResult)
		''' <summary>True when the user stopped the acquisition (never without a window).</summary>
		Public ReadOnly Property IsCancelled As Boolean
	End Class

End Namespace
