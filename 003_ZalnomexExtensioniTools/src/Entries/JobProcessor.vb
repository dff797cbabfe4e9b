' Declares which job types this job processor extension accepts and hands each job to the iTools
' job commands after the base class has handled it. SupportedJobs builds a fixed list of job names
' and drops any that the configuration marks inactive. Disabling a configured job therefore
' removes it from the list, while a name with no configured job stays in.
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Extension.iTools.Commands
Imports Zalnomex.Extension.iTools.Services

Namespace Entries

	Public Class JobProcessor
		Inherits Zalnomex.Common.Extension.Entries.JobProcessor

		''' <summary>
		''' The field initializer creates this instance with the entry, not in Load, so ExecuteJob
		''' has it even though Load adds nothing; WithEvents lets the class handle its events.
		''' </summary>
		Dim WithEvents _commands As New JobProcessorCommands

		''' <summary>
		''' The list is rebuilt and filtered against ConfigurationService.Jobs on every read, so
		''' activity changes show up on the next read.
		''' </summary>
		Public Overrides ReadOnly Property SupportedJobs As IEnumerable(Of String)
			Get
				Dim commandIds = {"Inventor.Create.pdf",
								  "Inventor.Create.pdf3d",
								  "Inventor.Create.dwf",
								  "Inventor.Create.stp",
								  "Inventor.Create.sat",
								  "Inventor.Create.igs",
								  "Inventor.Create.jt",
								  "Inventor.Create.x_t",
								  "Inventor.Create.x_b",
								  "Inventor.Create.SheetMetal.dxf",
								  "Inventor.Create.dwg",
								  "Inventor.Create.dwg3d",
								  "Inventor.Create.dxf",
								  "Inventor.Create.image",
								  "Inventor.print",
								  "Inventor.Create.rfa",
								  "Inventor.Create.ifc",
								  "Inventor.Create.adsk",
								  "Inventor.iLogic",
								  "Autocad.Create.dwf",
								  "Autocad.Create.pdf",
								  "Autocad.Create.dwg",
								  "Autocad.Create.dxf",
								  "PreProcessFile",
								  "PreProcessItem",
								  "PreProcessChangeOrder",
								  "PreProcessCustomObject",
								  "Word.Create.pdf",
								  "Excel.Create.pdf",
								  "Visio.Create.pdf",
								  "Image.Create",
								  "EntityToDisc.File",
								  "Watermark.pdf",
								  "EntityDelete.Attachment",
								  "Item.Update",
								  "Item.Update.Definition",
								  "Scheduled.Job.Route",
								  "Scheduled.Job.Purge",
								  "DetachAttachmentsFromItem",
								  "DetachAttachmentsFromFile",
								  "QueueJobGroup",
									"Inventor.Create.stl",
								  "Inventor.Create.obj",
									  "Autocad.Create.ElectricalProject.pdf",
									  "Powerpoint.Create.pdf",
									  "SynchronizeAttachmentWithItem"}.ToList
				' Drops a name only if a configured job with that name is inactive. Unconfigured
				' names stay supported. Example: one inactive "Inventor.Create.pdf" entry leaves
				' 45 of 46.
				commandIds.RemoveAll(Function(x) ConfigurationService.Jobs.Any(Function(x2) Not x2.IsActive AndAlso x = x2.Name))
				Return commandIds.ToArray()
			End Get
		End Property

#Region "Load"
		Public Overrides Sub Load(ByRef loader As Object)
			MyBase.Load(loader)

		End Sub
#End Region

#Region "Functions"
		''' <summary>
		''' The base class handles the job first, and only then do the iTools commands run for it.
		''' </summary>
		Public Overrides Sub ExecuteJob(context As Object, job As Object)
			MyBase.ExecuteJob(context, job)

			_commands.ExecuteJob()
		End Sub
#End Region
	End Class
End Namespace
