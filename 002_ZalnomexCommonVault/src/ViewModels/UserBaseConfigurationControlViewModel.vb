' Exposes a UserBase configuration to data binding. Only replacing Configuration raises a change
' event, and the parameterless constructor leaves it Nothing until a caller assigns it.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports Autodesk.Connectivity.WebServices
Imports Zalnomex.Common.Vault.Models

Namespace ViewModels
  Public Class UserBaseConfigurationControlViewModel : Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Private Sub OnPropertyChanged(<CallerMemberName> Optional ByVal propertyName As String = Nothing)
      RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Private _Configuration As UserBase
    Public Property Configuration As UserBase
      Get
        Return _Configuration
      End Get
      Set(value As UserBase)
        ' An equal value returns early, so bindings are not refreshed for a no-op assignment.
        If Equals(_Configuration, value) Then
          Return
        End If

        _Configuration = value
        OnPropertyChanged()

      End Set
    End Property

    Public Sub New()
    End Sub
  End Class
End Namespace
