Imports System.IO
Imports System.Runtime.CompilerServices
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Vault.Services

Namespace Utils
	Partial Public Module ExtensionMethods

		''' <summary>
		''' The explorer's selection type of a kind of selection.
		''' </summary>
		<Extension()>
		Public Function ToSelectionTypeId(selectionType As Enums.SelectionType) As Autodesk.Connectivity.Explorer.Extensibility.SelectionTypeId
			Return If(selectionType = Enums.SelectionType.File, "FILE", "ITEM").ToSelectionTypeId()
		End Function

		''' <summary>
		''' The names of the categories of an entity class (FILE, FLDR, ITEM, CUSTENT).
		''' </summary>
		<Extension()>
		Public Function EntityNameMapping(entityClassId As String) As IEnumerable(Of String)
			Return VaultService.Instance.Categories(entityClassId).Select(Function(x) x.Name)
		End Function

		''' <summary>
		''' The vault full name of a file of the work folder, e.g. C:\Work\Designs\A.ipt gives
		''' $/Designs/A.ipt.
		''' </summary>
		<Extension()>
		Public Function ToVaultFullName(file As FileInfo) As String
			Return file.FullName.ToVaultFullName()
		End Function

		''' <summary>
		''' The file version at the parent end of the association.
		''' </summary>
		<Extension()>
		Public Function GetFileIteration(fileAssociation As FileAssocLite, connection As Connection) As FileIteration
			Return New FileIteration(connection, connection.WebServiceManager.DocumentService.GetFileById(fileAssociation.ParFileId))
		End Function

	End Module
End Namespace
