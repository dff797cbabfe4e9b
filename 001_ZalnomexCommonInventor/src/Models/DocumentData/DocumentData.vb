' Builds a snapshot of an open Inventor document: its internal name, full path and type, then
' optional data gathered in a fixed order. The tree of referenced files is built before any save.
' The file is saved next, if asked, and only then are Physical and Assets built, so they read the
' saved file. The flags are passed on to those objects, and the Vault entity is built from the
' path alone.
Imports System.Diagnostics.Eventing.Reader
Imports Autodesk.Connectivity.WebServices
Imports System.IO
Imports Autodesk.Connectivity.WebServicesTools
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Inventor.Connectors
Imports Inventor
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Extension

Namespace Models.DocumentData
    Public Class DocumentData

        Public Property InternalName As String = String.Empty
        Public Property FullName As String
        Public Property Type As DocumentTypeEnum = DocumentTypeEnum.kPartDocumentObject
        Public Property Physical As Physical
        Public Property Assets As Assets
        Public Property Vault As Zalnomex.Common.Vault.Models.DocumentData.VaultEntity
        Public Property Ifile As Ifile

        Sub New(doc As Global.Inventor.Document,
                Optional vaultService As VaultService = Nothing,
                Optional save As Boolean = False,
                Optional createThumbNail As Boolean = False,
                Optional createAssets As Boolean = True,
                Optional collectiPropData As Boolean = False,
                Optional collectSheetMData As Boolean = False,
                Optional collectDRelationData As Boolean = False,
                Optional validateIsImported As Boolean = False)


            Me.InternalName = doc.InternalName
            Me.FullName = doc.FullFileName
            Me.Type = doc.DocumentType

            If collectDRelationData Then Me.Ifile = New Ifile(doc)

            If save Then
                ' Sets the attributes to Normal, which clears read-only, so that Save can write to
                ' the file.
                IO.File.SetAttributes(doc.FullFileName, IO.FileAttributes.Normal)
                ' Asks Inventor to save an isometric view of the active component as the
                ' thumbnail.
                doc.SetThumbnailSaveOption(ThumbnailSaveOptionEnum.kActiveComponentIsoViewOnSave, "")
                doc.Save()
            End If

            Me.Physical = New Physical(doc, createThumbNail, collectiPropData, collectSheetMData, validateIsImported)
            Me.Assets = New Assets(doc, createAssets)

            ' The service is only checked for Nothing and never passed on, so Vault stays Nothing
            ' when no service is given.
            If vaultService IsNot Nothing Then Me.Vault = New Zalnomex.Common.Vault.Models.DocumentData.VaultEntity(doc.FullFileName)
            Return
        End Sub

        ''' <summary>
        ''' Leaves the empty name and part type defaults, and all object properties Nothing.
        ''' </summary>
        Sub New()

        End Sub
    End Class
End Namespace
