' View model for one tab item wrapping a Vault entity, exposing a child data card view model, the
' entity's name and a type icon for data binding. Changing SelectedEntity drops the cached icon
' and raises change events for DisplayName, Icon and SelectedEntity, so bound views re-read them.
' The icon is only built when Icon is first read after that. Every notification reuses shared,
' pre-built event argument objects.
Imports Zalnomex.Common.Vault.Utils

Namespace ViewModels
    Public Class DataCardTabControlTabItemViewModel
        Implements ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' Shared by all instances, so each raise reuses the same argument objects instead of
        ''' allocating new ones.
        ''' </summary>
        Private Shared ReadOnly Property PropertyArgs As New ChangedArgs

        Private Class ChangedArgs
            Property DataCard As New ComponentModel.PropertyChangedEventArgs("DataCard")
            Property DisplayName As New ComponentModel.PropertyChangedEventArgs("DisplayName")
            Property Icon As New ComponentModel.PropertyChangedEventArgs("Icon")
            Property SelectedEntity As New ComponentModel.PropertyChangedEventArgs("SelectedEntity")
            Property _iconProperty As New ComponentModel.PropertyChangedEventArgs("_icon")
        End Class

        Private _DataCard As DataCardTabVaultBaseControlViewModel
        Public Property DataCard As DataCardTabVaultBaseControlViewModel
            Get
                Return _DataCard
            End Get
            Set(value As DataCardTabVaultBaseControlViewModel)
                ' Assigning an equal value returns early, so no change event fires.
                If Object.Equals(_DataCard, value) Then Exit Property
                _DataCard = value
                NotifyPropertyChanged(PropertyArgs.DataCard)
            End Set
        End Property

        Private _SelectedEntity As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity
        Property SelectedEntity As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity
            Get
                Return _SelectedEntity

            End Get

            Set(value As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity)
                If Object.Equals(_SelectedEntity, value) Then Exit Property
                _SelectedEntity = value
                ' Writes the backing field directly, which skips the _icon setter's notifications;
                ' the explicit raises below cover Icon instead.
                __icon = Nothing
                NotifyPropertyChanged(PropertyArgs.DisplayName)
                NotifyPropertyChanged(PropertyArgs.Icon)
                NotifyPropertyChanged(PropertyArgs.SelectedEntity)
            End Set
        End Property

        Public ReadOnly Property DisplayName As String
            Get
                ' Needs SelectedEntity set; with Nothing this read throws a
                ' NullReferenceException.
                Return SelectedEntity.EntityName

            End Get
        End Property


        Private __icon As Windows.Media.Imaging.BitmapImage
        Private Property _icon As Windows.Media.Imaging.BitmapImage
            Get
                Return __icon
            End Get
            Set(value As Windows.Media.Imaging.BitmapImage)
                If Object.Equals(__icon, value) Then Exit Property
                __icon = value
                NotifyPropertyChanged(PropertyArgs.Icon)
                NotifyPropertyChanged(PropertyArgs._iconProperty)
            End Set
        End Property

        ReadOnly Property Icon As Windows.Media.Imaging.BitmapImage
            Get
                If _icon Is Nothing Then
                    ' Assigning through _icon raises Icon again during this read; a re-read then
                    ' gets the cached image. If TypeIcon returns Nothing, the lookup repeats on
                    ' every read.
                    _icon = ExtensionMethods.TypeIcon(SelectedEntity)
                End If

                Return _icon

            End Get
        End Property


        Public Sub New(Entity As Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.IEntity)
            ' No handler can be attached yet, so the change events raised by these two assignments
            ' reach no listener.
            DataCard = New DataCardTabVaultBaseControlViewModel()
            SelectedEntity = Entity
        End Sub

        Public Event PropertyChanged As ComponentModel.PropertyChangedEventHandler Implements ComponentModel.INotifyPropertyChanged.PropertyChanged

        Protected Sub NotifyPropertyChanged(eventArgs As ComponentModel.PropertyChangedEventArgs)
            RaiseEvent PropertyChanged(Me, eventArgs)
        End Sub
    End Class


End Namespace
