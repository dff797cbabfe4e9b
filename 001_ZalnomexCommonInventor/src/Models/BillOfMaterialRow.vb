' Wraps an Inventor BOM row with Inventor-side and Vault-side data that is looked up on demand,
' plus parent and child links for building a tree. The row object creates its Inventor data from
' the BOM row first and then hands that instance to its Vault data, so every Vault lookup starts
' from the Inventor component definition or file name. Each getter works out its value on first
' read and keeps it in a private backing property, and setters overwrite that stored value. Most
' lookup failures are caught and leave an empty or Nothing value; the component definition getter
' is the one that throws.
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Inventor
Imports Zalnomex.Common.Inventor.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Utils
Imports System.Drawing

Namespace Models

  Public Class BillOfMaterialRow

#Region " Public Properties "

    Public Property Parent As BillOfMaterialRow

    ''' <summary>
    ''' Starts as an empty list, so callers can add children without a null check; nothing in this
    ''' class fills it or Parent.
    ''' </summary>
    Public Property Children As New List(Of BillOfMaterialRow)

    Public Property InventorData As BillOfMaterialRowInventorData

    Public Property VaultData As BillOfMaterialRowVaultData

#End Region

#Region " Constructor "

    Public Sub New(inventorBomRow As BOMRow)

      InventorData = New BillOfMaterialRowInventorData(inventorBomRow)
      ' Must run after InventorData is assigned, because the Vault data keeps and queries this
      ' exact instance.
      VaultData = New BillOfMaterialRowVaultData(InventorData)

    End Sub

#End Region

#Region " Public Methods "

#End Region

  End Class

  Public Class BillOfMaterialRowInventorData

#Region " Public Properties "

    Public Property BomRow As BOMRow

    Private Property _document As Document

    Public Property Document As Document
      Get

        ' A failed or Nothing lookup is not stored, so it is tried again on the next read; the
        ' ComponentDefinition check sits outside the Try, so its exception still surfaces.
        If _document Is Nothing AndAlso ComponentDefinition IsNot Nothing Then
          Try
            _document = ComponentDefinition.Document
          Catch ex As Exception
          End Try
        End If

        Return _document
      End Get
      Set(value As Document)
        _document = value
      End Set
    End Property

    Private Property _propertySets As PropertySets

    Public Property PropertySets As PropertySets
      Get

        If _propertySets Is Nothing AndAlso ComponentDefinition IsNot Nothing Then
          ' Virtual components have no document of their own, so their property sets are read from
          ' the definition itself.
          If IsVirtualComponent Then
            If CType(ComponentDefinition, VirtualComponentDefinition).PropertySets IsNot Nothing Then
              _propertySets = CType(ComponentDefinition, VirtualComponentDefinition).PropertySets
            End If
          Else
            If ComponentDefinition.Document IsNot Nothing AndAlso ComponentDefinition.Document.PropertySets IsNot Nothing Then
              _propertySets = ComponentDefinition.Document.PropertySets
            End If
          End If
        End If

        Return _propertySets
      End Get
      Set(value As PropertySets)
        _propertySets = value
      End Set
    End Property

    Public ReadOnly Property BaseUnits As String
      Get
        Try

          ' Not stored, and read inside the Try, so a missing document or quantity yields an empty
          ' string instead of an exception.
          Return Document.ComponentDefinition.BOMQuantity.BaseUnits
        Catch Ex As Exception
          Return String.Empty
        End Try
      End Get
    End Property

    Public ReadOnly Property IsVirtualComponent As Boolean
      Get
        Return TypeOf ComponentDefinition Is VirtualComponentDefinition
      End Get
    End Property

    Private Property _componentDefintion As ComponentDefinition

    Public Property ComponentDefinition As ComponentDefinition
      Get

        If _componentDefintion Is Nothing Then
          Try
            ' Inventor collections are 1-based, so this takes the row's first definition; the
            ' error is rethrown with the item number, and because Document, PropertySets,
            ' FileFullName and IsVirtualComponent read this outside their own Try blocks, it
            ' reaches their callers too.
            _componentDefintion = BomRow.ComponentDefinitions.Item(1)
          Catch ex As Exception
            Throw New Exception($"Failed access ComponentDefinition in BillOfMaterialRow at {BomRow.ItemNumber}, error: {ex.Message}")
          End Try
        End If

        Return _componentDefintion
      End Get
      Set(value As ComponentDefinition)
        _componentDefintion = value
      End Set
    End Property

    Private Property _fileFullName As String = String.Empty

    Public Property FileFullName As String
      Get

        ' A blank value counts as not yet found, so the lookup repeats on every read until it
        ' yields a non-blank name.
        If String.IsNullOrWhiteSpace(_fileFullName) Then
          If Not ComponentDefinition Is Nothing Then
            Try

              If IsVirtualComponent Then
                ' Virtual components use their display name in place of a file path.
                _fileFullName = CType(ComponentDefinition, VirtualComponentDefinition).DisplayName
              Else

                Dim doc As Document = ComponentDefinition.Document

                _fileFullName = doc.FullFileName
              End If
            Catch ex As Exception
            End Try
            ' Falls back to the referenced file descriptor when the definition route failed or
            ' gave an empty name.
            If String.IsNullOrEmpty(_fileFullName) Then
              Try
                _fileFullName = BomRow.ReferencedFileDescriptor.ReferencedFile.FullFileName
              Catch ex As Exception

              End Try
            End If
          End If
        End If
        Return _fileFullName
      End Get
      Set(value As String)
        _fileFullName = value
      End Set
    End Property

#End Region

#Region " Constructor "

    Public Sub New(inventorBomRow As BOMRow)
      BomRow = inventorBomRow
    End Sub

#End Region

  End Class

  Public Class BillOfMaterialRowVaultData

#Region " Private Properties "

    Private Property InventorData As BillOfMaterialRowInventorData

#End Region

#Region " Public Properties "

    Public Property Drawings As New List(Of BillOfMaterialDrawing)

    Private Property _file As Autodesk.Connectivity.WebServices.File

    Public Property File As Autodesk.Connectivity.WebServices.File
      Get

        If _file Is Nothing Then
          ' No Vault file exists for a virtual component, so a new File object is made whose Name
          ' is the Part Number from the property set with this id; if that read fails, the object
          ' keeps no name.
          If InventorData.IsVirtualComponent Then
            If InventorData.ComponentDefinition.PropertySets IsNot Nothing Then
              _file = New Autodesk.Connectivity.WebServices.File
              Try
                _file.Name = InventorData.PropertySets.Item("{32853F0F-3444-11D1-9E93-0060B03C1CA6}").Item("Part Number")?.Value
              Catch ex As Exception

              End Try
            End If
          Else
            If Not String.IsNullOrWhiteSpace(InventorData.FileFullName) Then
              If VaultService.Instance IsNot Nothing Then
                ' The Vault file is found by its local working-folder path through the shared
                ' service instance; a Nothing result is not stored and is looked up again next
                ' time.
                _file = VaultService.Instance.GetVaultFileByWorkFolderName(InventorData.FileFullName)
              End If
            End If
          End If
        End If
        Return _file
      End Get
      Set(value As Autodesk.Connectivity.WebServices.File)
        _file = value
      End Set
    End Property

    Private Property _properties As IEnumerable(Of PropInst)

    Public Property Properties As IEnumerable(Of PropInst)
      Get
        If _properties Is Nothing Then
          ' Set to the empty sequence first, so when there is no service, no file, or a virtual
          ' component, the empty result is kept and the query is not repeated.
          _properties = Enumerable.Empty(Of PropInst)
          If VaultService.Instance IsNot Nothing Then
            If Not InventorData.IsVirtualComponent AndAlso File IsNot Nothing Then
              ' Requests the values of every FILE property definition for the file's iteration in
              ' one call.
              Dim propertyValues = VaultService.Instance.GetPropertyValues(File.ToFileIteration, VaultService.Instance.PropertyDefinitions("FILE").ToArray).ToArray
              If propertyValues IsNot Nothing Then
                _properties = propertyValues
              End If
            End If
          End If
        End If
        Return _properties
      End Get
      Set(value As IEnumerable(Of PropInst))
        _properties = value
      End Set
    End Property

    Private Property _thumbnail As Image

    Public Property Thumbnail As Image
      Get
        ' Only tried once a named file exists; virtual components have empty Properties, so their
        ' thumbnail stays Nothing.
        If File IsNot Nothing AndAlso File.Name IsNot Nothing AndAlso _thumbnail Is Nothing Then
          If VaultService.Instance IsNot Nothing Then

            Dim imageData = Properties.FirstOrDefault(Function(x) x.ToSystemName = "Thumbnail")?.Val

            If imageData IsNot Nothing Then
              ' The raw value of the "Thumbnail" property is turned into a 200 by 200 image.
              _thumbnail = ImageService.ThumbnailToImage(imageData, 200, 200)
            End If
          End If
        End If
        Return _thumbnail
      End Get
      Set(value As Image)
        _thumbnail = value
      End Set
    End Property

#End Region

#Region " Constructor "

    Public Sub New(inventorData As BillOfMaterialRowInventorData)
      Me.InventorData = inventorData
    End Sub

#End Region

  End Class

End Namespace
