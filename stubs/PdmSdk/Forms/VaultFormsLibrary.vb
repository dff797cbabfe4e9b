' Stand-in for the PDM system's client SDK: the vault forms library (log-on, acquisition with progress, entity selection) without windows.
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Results
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Settings
Imports Autodesk.DataManagement.Client.Framework.Vault.Results
Imports Autodesk.DataManagement.Client.Framework.Vault.Settings

Namespace Autodesk.DataManagement.Client.Framework.Vault.Forms

	''' <summary>The vault's dialogs. No window is opened: each does its work, or answers as a user who cancels would.</summary>
	Public NotInheritable Class Library

		Private Sub New()
		End Sub

		''' <summary>
		''' Restores the log-on of this program (the connection of the last ConnectionManager.LogIn still connected);
		''' Nothing when there is none to restore (a user would have to type one in).
		''' </summary>
		Public Shared Function Login(settings As LoginSettings) As Connection
			If settings.AutoLoginMode = LoginSettings.AutoLoginModeValues.Prompt Then Return Nothing
			Return Vault.Library.ConnectionManager.Current
		End Function

		''' <summary>Acquires the files of the settings (see FileManager.AcquireFiles), printing the window text and what was written.</summary>
		Public Shared Function AcquireFiles(settings As AcquireFilesSettings) As AcquireFilesResults
			Dim caption = If(TryCast(settings, ProgressAcquireFilesSettings)?.WindowText, TryCast(settings, InteractiveAcquireFileSettings)?.WindowText)
			If Not String.IsNullOrEmpty(caption) Then Console.WriteLine(caption)
			Dim results = settings.Connection.FileManager.AcquireFiles(settings)
			For Each result In results.FileResults
				Console.WriteLine($"  {result.File.EntityName} -> {result.LocalPath.FullPath}")
			Next
			Return results
		End Function

		''' <summary>Without a window nobody picks an entity: the result is Nothing, as for a cancelled dialog.</summary>
		Public Shared Function SelectEntity(connection As Connection, settings As SelectEntitySettings) As SelectEntityResults
			Console.WriteLine($"{settings.DialogCaption}: no entity selected (no window)")
			Return Nothing
		End Function

	End Class

End Namespace

Namespace Autodesk.DataManagement.Client.Framework.Vault.Forms.Settings

	Public Class LoginSettings

		Public Enum AutoLoginModeValues
			''' <summary>Always ask the user.</summary>
			Prompt = 0
			''' <summary>Restore the last log-on, asking when it fails.</summary>
			RestoreOrPrompt = 1
			''' <summary>Restore the last log-on without asking.</summary>
			Restore = 2
		End Enum

		Public Property AutoLoginMode As AutoLoginModeValues
	End Class

	''' <summary>Acquisition settings for a progress window owned by parent, titled windowText.</summary>
	Public Class ProgressAcquireFilesSettings
		Inherits AcquireFilesSettings

		Public Sub New(connection As Connection, parent As IntPtr, windowText As String, useWorkingFolder As Boolean)
			MyBase.New(connection, useWorkingFolder)
			Me.WindowText = windowText
		End Sub

		Friend ReadOnly Property WindowText As String
	End Class

	''' <summary>Acquisition settings for an interactive window owned by parent, titled windowText.</summary>
	Public Class InteractiveAcquireFileSettings
		Inherits AcquireFilesSettings

		Public Sub New(connection As Connection, parent As IntPtr, windowText As String, useWorkingFolder As Boolean)
			MyBase.New(connection, useWorkingFolder)
			Me.WindowText = windowText
		End Sub

		Friend ReadOnly Property WindowText As String
	End Class

	''' <summary>What the selection dialog offers; held for the dialog.</summary>
	Public Class SelectEntitySettings
		Public Property PersistenceKey As String
		Public Property MultipleSelect As Boolean
		Public Property DialogCaption As String
		Public Property SelectionTextLabel As String
		Public Property ClearTextBoxOnNonActionableEntity As Boolean
		Public ReadOnly Property ActionableEntityClassIds As New List(Of String)
		Friend Property Revisions As (Show As Boolean, Latest As Boolean, Released As Boolean)
		Friend Property ActionButtons As (Ok As String, Cancel As String, Help As String, ShowCancel As Boolean)

		Public Sub ConfigureRevisions(showRevisions As Boolean, latestOnly As Boolean, releasedOnly As Boolean)
			Revisions = (showRevisions, latestOnly, releasedOnly)
		End Sub

		Public Sub ConfigureActionButtons(okText As String, Optional cancelText As String = Nothing, Optional helpText As String = Nothing, Optional showCancel As Boolean = True)
			ActionButtons = (okText, cancelText, helpText, showCancel)
		End Sub
	End Class

End Namespace

Namespace Autodesk.DataManagement.Client.Framework.Vault.Forms.Results

	Public Class SelectEntityResults

		Friend Sub New(selectedEntities As IEnumerable(Of IEntity))
			Me.SelectedEntities = selectedEntities.ToArray()
		End Sub

		Public ReadOnly Property SelectedEntities As IEnumerable(Of IEntity)
	End Class

End Namespace
