' Backs a BOM structure picker by holding a bindable list of entries, each wrapping one Inventor
' BOMStructureEnum value, plus the selected entry. Initialize must be called after construction to
' fill the list and choose a selection. The selection can be set as an entry or as a raw enum
' value. Both routes end in the same field and raise change notices for both property names.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Inventor

Namespace ViewModels

    Public Class BomstructureControlViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Private _BomStructures As ObservableCollection(Of Models.InventorBomstructure)

        Public Property BomStructures As ObservableCollection(Of Models.InventorBomstructure)
            Get
                Return _BomStructures
            End Get
            Set
                If Object.Equals(BomStructures, Value) Then Return

                _BomStructures = Value
                OnPropertyChanged(NameOf(BomStructures))
            End Set
        End Property
        Private _SelectedBomstructure As Models.InventorBomstructure

        Public Property SelectedBomstructure As Models.InventorBomstructure
            Get
                Return _SelectedBomstructure
            End Get
            Set
                If Object.Equals(_SelectedBomstructure, Value) Then Return

                _SelectedBomstructure = Value
                ' Both names are announced because SelectedBomStructureEnum is computed from this
                ' entry and has no field of its own.
                OnPropertyChanged(NameOf(SelectedBomStructureEnum))
                OnPropertyChanged(NameOf(SelectedBomstructure))
            End Set
        End Property

        ''' <summary>
        ''' The list starts empty, so SelectedBomstructure stays Nothing until Initialize picks one,
        ''' and reading SelectedBomStructureEnum before then fails.
        ''' </summary>
        Sub New()
            BomStructures = New ObservableCollection(Of Models.InventorBomstructure)
        End Sub

        Public Sub Initialize(inventorBomstructureCombobox As Views.Controls.BomstructureControl,
            previousSelectedBomstructure As BOMStructureEnum,
            bomStructureList As IEnumerable(Of BOMStructureEnum),
            isVirtualComponent As Boolean)

            AddBomstructures(bomStructureList, isVirtualComponent)


            ' Comparing an enum with Nothing compares it with zero. A zero value therefore counts
            ' as no previous choice and takes the first list entry, while any other value must
            ' match an entry added just above.
            If previousSelectedBomstructure <> Nothing Then
                SelectedBomStructureEnum = previousSelectedBomstructure
            Else
                SelectedBomstructure = BomStructures.First
            End If
        End Sub

        ''' <summary>
        ''' Appends and never clears, so a second call duplicates entries. With no list given, a
        ''' default set is built: for a virtual component only Normal and Phantom (2 entries),
        ''' otherwise also Reference, Inseparable and Purchased (5 entries).
        ''' </summary>
        Public Sub AddBomstructures(bomStructureList As IEnumerable(Of BOMStructureEnum), isVirtualComponent As Boolean)
            If bomStructureList IsNot Nothing Then
                For Each bomStructureItem As BOMStructureEnum In bomStructureList
                    BomStructures.Add(New Models.InventorBomstructure(bomStructureItem))
                Next
            Else
                BomStructures.Add(New Models.InventorBomstructure(BOMStructureEnum.kNormalBOMStructure))
                BomStructures.Add(New Models.InventorBomstructure(BOMStructureEnum.kPhantomBOMStructure))

                If Not isVirtualComponent Then
                    BomStructures.Add(New Models.InventorBomstructure(BOMStructureEnum.kReferenceBOMStructure))
                    BomStructures.Add(New Models.InventorBomstructure(BOMStructureEnum.kInseparableBOMStructure))
                    BomStructures.Add(New Models.InventorBomstructure(BOMStructureEnum.kPurchasedBOMStructure))
                End If
            End If

        End Sub

        <PropertyChanged.DoNotCheckEquality>
        Public Property SelectedBomStructureEnum As BOMStructureEnum
            Get
                Return SelectedBomstructure.BomStructure
            End Get
            Set
                ' The Nothing test comes first because the getter reads through
                ' SelectedBomstructure, so on the first assignment the lookup always runs.
                If SelectedBomstructure IsNot Nothing AndAlso SelectedBomStructureEnum = Value Then Return

                ' First throws InvalidOperationException when no entry holds the value, so the
                ' value must be one that AddBomstructures put in the list.
                SelectedBomstructure = BomStructures.First(Function(x) x.BomStructure = Value)
                OnPropertyChanged(NameOf(SelectedBomStructureEnum))
            End Set
        End Property

        Protected Sub OnPropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

    End Class
End Namespace
