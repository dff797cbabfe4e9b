' Models a bill-of-materials tree in which each row links to its parent and children and carries
' quantities, structure flags and a Vault file record. The first read of that file's property
' values fetches them from the Vault service and caches them, and a setter lets callers supply
' them instead.
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Utils

Namespace Models.Bom

    Public Class BomRow

        Public Property Parent As BomRow
        ''' <summary>
        ''' Starts as an empty list, so code walking the tree needs no null check on children.
        ''' </summary>
        Public Property ChildRows As List(Of BomRow) = New List(Of BomRow)
        Public Property Index As Integer
        Public Property FileInformation As BomRowFileInformation
        Public Property Thumbnail As System.Drawing.Image = Nothing
        Public Property ItemNumber As String
        Public Property ItemQuantity As Integer
        Public Property Merged As Boolean
        Public Property Promoted As Boolean
        Public Property RolledUp As Boolean
        Public Property TotalQuantity As String
        Public Property TotalQuantityOverridden As Boolean
        Public Property Type As Global.Inventor.ObjectTypeEnum
        Public Property BomStructure As Global.Inventor.BOMStructureEnum
        Public Property FilePath As String
        Public Property BaseUnit As String


    End Class

    Public Class BomRowFileInformation

        Public Property Drawing As BomRowFileInformation
        Public Property File As Autodesk.Connectivity.WebServices.File
        Private Property _properties As IEnumerable(Of Autodesk.Connectivity.WebServices.PropInst)

        Public Sub New(ByVal vaultFile As Autodesk.Connectivity.WebServices.File)

            File = vaultFile

        End Sub

        Public Property Properties As IEnumerable(Of Autodesk.Connectivity.WebServices.PropInst)
            Get
                If _properties Is Nothing Then

                    ' Set to empty before the fetch, so if the fetch throws, later reads return
                    ' the empty sequence without retrying.
                    _properties = Enumerable.Empty(Of Autodesk.Connectivity.WebServices.PropInst)
                    ' Asks for the values of every definition registered under "FILE" for this
                    ' file's iteration, and materializes them so the cache is not re-evaluated.
                    Dim props = VaultService.Instance.GetPropertyValues(File.ToFileIteration(), VaultService.Instance.PropertyDefinitions("FILE").ToArray()).ToArray()
                    If props IsNot Nothing Then
                        _properties = props
                    End If

                End If
                Return _properties
            End Get
            Set(ByVal value As IEnumerable(Of Autodesk.Connectivity.WebServices.PropInst))
                ' Assigning Nothing clears the cache, so the next read fetches again.
                _properties = value
            End Set
        End Property


    End Class

End Namespace
