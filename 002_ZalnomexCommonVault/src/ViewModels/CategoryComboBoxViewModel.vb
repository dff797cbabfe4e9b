' A combo-box view model that lists Vault categories for one entity class and tracks the chosen
' one. Category lists are cached per entity class id in a dictionary shared by every instance, so
' later loads merge new categories into the cached list instead of rebuilding it. The first
' instance constructed subscribes to the Vault connection event, and a log-out empties that shared
' cache.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Services
Imports Task = System.Threading.Tasks.Task

Namespace ViewModels
    Public Class CategoryComboboxViewModel
        Implements INotifyPropertyChanged

#Region "INotifyPropertyChanged"

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region

#Region "Properties"

        Private _Categories As ObservableCollection(Of Category)
        ''' <summary>
        ''' Gets or sets the Categories displayed in the ComboBox.
        ''' </summary>
        ''' <value>
        ''' The categories.
        ''' </value>
        Public Property Categories As ObservableCollection(Of Category)
            Get
                Return Me._Categories
            End Get
            Set
                If Equals(Categories, Value) Then Return
                Me._Categories = Value
            End Set
        End Property

        ''' <summary>
        ''' Shared by all instances and keyed by entity class id. Each value is an array snapshot
        ''' that AddCategories replaces whenever it merges new entries.
        ''' </summary>
        Private Shared _PreviousCategories As Dictionary(Of String, IEnumerable(Of Category)) = New Dictionary(Of String, IEnumerable(Of Category))
        ''' <summary>
        ''' Gets or sets the _PreviousCategories.
        ''' </summary>
        ''' <value>
        ''' The _PrevioudCategories. Stores all previously added Categories for each EntityClassId (prevents adding categories multiple times and creating duplicates).
        ''' </value>
        Public Shared Property PreviousCategories As Dictionary(Of String, IEnumerable(Of Category))
            Get
                Return _PreviousCategories
            End Get
            Set
                _PreviousCategories = Value
            End Set
        End Property

        Private _EntityClassId As String
        ''' <summary>
        ''' Gets or sets the entity class identifier.
        ''' </summary>
        ''' <value>
        ''' The entity class identifier.
        ''' </value>
        Private Property EntityClassId As String
            Get
                Return Me._EntityClassId
            End Get
            Set
                If String.Equals(Me._EntityClassId, Value, StringComparison.Ordinal) Then Return
                Me._EntityClassId = Value
            End Set
        End Property

        Private Property _selectedCategory As Category

        ''' <summary>
        ''' Gets or sets the selected category.
        ''' </summary>
        ''' <value>
        ''' The selected category.
        ''' </value>
        Public Property SelectedCategory As Category
            Get
                Return Me._selectedCategory
            End Get
            Set(value As Category)
                If Equals(SelectedCategory, value) Then Return
                Me._selectedCategory = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the name of the selected category.
        ''' </summary>
        ''' <value>
        ''' The name of the selected category.
        ''' </value>
        Public Property SelectedCategoryName As String
            Get
                Return Me.SelectedCategory?.CategoryName
            End Get
            Set
                If String.Equals(Me.SelectedCategoryName, Value, StringComparison.Ordinal) Then Return
                ' Looks the category up by name in Categories. The first match wins on duplicate
                ' names, and an unknown name sets SelectedCategory to Nothing.
                Me.SelectedCategory = Me.Categories.FirstOrDefault(Function(x) x.CategoryName = Value)
            End Set
        End Property

        ''' <summary>
        ''' Shared guard so the connection handler is attached once per process rather than once per
        ''' instance.
        ''' </summary>
        Private Shared Property VaultChangedEventHandled As Boolean = False

#End Region

#Region "Methods"

        ''' <summary>
        ''' Clears the _PreviousCategories. This prevents adding Categories multiple times and creating duplicates.
        ''' </summary>
        Public Sub ClearPreviousSelection()
            PreviousCategories.Clear()
        End Sub

        Private Sub OnVaultConnectionChanged(sender As Object, e As ConnectionEventArgs, connectionState As VaultConnectionChange)
            If connectionState = VaultConnectionChange.LogOut Then
                ClearPreviousSelection()
            End If
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="CategoryComboBoxViewModel" /> class.
        ''' </summary>
        Public Sub New()
            Me.Categories = New ObservableCollection(Of Category)

            If Not VaultChangedEventHandled Then
                ' The handler is bound to this first instance, but it only clears the shared
                ' dictionary, so a log-out resets the cache for all instances.
                AddHandler VaultService.OnVaultConnetionChanged, New VaultService.OnVaultConnetionChangedEventHandler(AddressOf Me.OnVaultConnectionChanged)
                VaultChangedEventHandled = True
            End If
        End Sub

        Public Sub AddCategories(entityClassId As String, categories As IEnumerable(Of Cat))
            Me.EntityClassId = entityClassId

            ' On the first load for an entity class, the wrapped categories are cached and
            ' appended to Categories without clearing it first, unlike the merge branch below.
            If Not PreviousCategories.ContainsKey(entityClassId) Then
                Dim addCategories = New List(Of Category)
                addCategories.AddRange(categories.Select(Function(x) New Category(x, entityClassId)).ToArray())

                Select Case Me.EntityClassId
                    Case "FILE"
                        ' For "FILE" only, a "<Default>" entry with Id -1 is put at index 0.
                        ' Because it is cached here and later merges only append, it stays first
                        ' in every later load.
                        addCategories.Insert(0, New Category(New Cat With {.Name = "<Default>", .Id = -1}, entityClassId))
                End Select

                PreviousCategories.Add(entityClassId, addCategories.ToArray())

                addCategories.ForEach(Sub(x) Me.Categories.Add(x))
            Else
                Dim allCategories = PreviousCategories(entityClassId).ToList()

                For Each cat In categories
                    ' Deduplicates by Vault category ID, keeping existing entries in place and
                    ' appending new ones at the end. For example, cached [A(1), C(3)] plus
                    ' incoming [A, B(2), C] gives [A, C, B], so name order is not kept for late
                    ' additions.
                    If Not allCategories.Any(Function(x) x.VaultCategory.ID = cat.Id) Then
                        allCategories.Add(New Category(cat, entityClassId))
                    End If
                Next

                Me.Categories.Clear()
                allCategories.ForEach(Sub(x) Me.Categories.Add(x))

                ' Replaces the cached snapshot with the merged list so the next call compares
                ' against everything seen so far.
                PreviousCategories.Remove(entityClassId)
                PreviousCategories.Add(entityClassId, allCategories.ToArray())
            End If

            Select Case Me.EntityClassId
                Case "FILE"
                    ' For "FILE" this picks the "<Default>" entry, which is always first and keeps
                    ' Categories non-empty.
                    Me.SelectedCategory = Me.Categories.First()
                Case Else
                    ' First with a predicate throws InvalidOperationException when no category
                    ' reports IsDefault, so non-FILE classes need one default category.
                    Me.SelectedCategory = Me.Categories.First(Function(x) x.VaultCategory.IsDefault())
            End Select
        End Sub

        Public Sub LoadCategories(entityClassId As String)
            ' Categories are sorted by name before merging, which sets the display order only on
            ' the first load for an entity class.
            Me.AddCategories(entityClassId, 
                    VaultService.Instance.Categories(entityClassId).OrderBy(Function(x) x.Name).ToArray)
        End Sub

#End Region
    End Class
End Namespace
