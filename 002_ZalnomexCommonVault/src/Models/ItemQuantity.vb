' A bindable item with a name, a quantity and an optional icon that notifies UI bindings through
' INotifyPropertyChanged. Each setter returns early when the value is unchanged. Otherwise it
' stores the value and raises PropertyChanged with that property's name.
Imports System.ComponentModel
Imports System.Windows.Media.Imaging

Namespace Models
Public Class ItemQuantity
  Implements INotifyPropertyChanged

  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

  Public Property Name As String
    Set(value As String)
      ' Names compare ordinally, so a change of letter case alone still counts as a change.
      If String.Equals(_Name, value, StringComparison.Ordinal) Then Exit Property
      _Name = value
      OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Name)))
    End Set
    Get
      Return _Name
    End Get
  End Property
  Private _Name As String

  Public Property Quantity As Double
    Set(value As Double)
      If _Quantity = value Then Exit Property
      _Quantity = value
      OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Quantity)))
    End Set
    Get
      Return _Quantity
    End Get
  End Property
  Private _Quantity As Double

  Public Property Icon As BitmapImage
    Set(value As BitmapImage)
      If Object.Equals(_Icon, value) Then Exit Property
      _Icon = value
      OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Icon)))
    End Set
    Get
      Return _Icon
    End Get
  End Property
  Private _Icon As BitmapImage

  Public Sub New(name As String, quantity As Double)
    ' Assigning through the properties reuses the change checks, but no handler can be attached
    ' yet, so no event reaches anyone during construction.
    Me.Name = name
    Me.Quantity = quantity
  End Sub

  Public Sub New(name As String, quantity As Double, icon As BitmapImage)
    Me.New(name, quantity)
    Me.Icon = icon
  End Sub

  Protected Sub OnPropertyChanged(eventArgs As PropertyChangedEventArgs)
    RaiseEvent PropertyChanged(Me, eventArgs)
  End Sub

End Class
End Namespace
