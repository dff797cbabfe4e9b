' Holds the settings shared by export jobs: state and revision sync, visibility, where the result
' is attached, the target folder, properties to copy, attachment type, naming schemes and
' category. The constructor forwards its two names to JobProcessorBase and then sets defaults, and
' most of the shown subclasses set AttachmentType after it has run. Each property guards its
' setter with an equality check, so NotifyPropertyChanged fires only when the stored value
' actually changes.
Imports System.Collections.ObjectModel
Imports Autodesk.Connectivity.WebServices
Imports Zalnomex.Common.Vault.Enums


Namespace Models
Public MustInherit Class JobProcessorExportBase
    Inherits JobProcessorBase


#Region "Constructor"
    Public Sub New(name As String, jobName As String)
        MyBase.New(name, jobName)

        ' SyncState, SyncRevision and AttachToParent change from False to True and so notify here;
        ' Hidden and AttachToItem receive values their fields already hold and notify nothing.
        ' AttachToItemPin is not set and stays False.
        SyncState = True
        SyncRevision = True
        Hidden = False
        AttachToParent = True
        AttachToItem = False
        ' Both lists start empty rather than Nothing, so readers can enumerate them without a null
        ' check unless Nothing is later assigned through a setter, which is accepted.
        CopyProperties = New ObservableCollection(Of CopyProperty)
        NamingSchemes = new ObservableCollection(Of NamingSchemeBase)

    End Sub
#End Region

#Region "Properties"

    Private _SyncState As Boolean
    Public Property SyncState As Boolean
        Get
            Return _SyncState
        End Get
        Set(value As Boolean)
            If _SyncState = value Then Return
            _SyncState = value
            NotifyPropertyChanged(NameOf(SyncState))
        End Set
    End Property

    Private _SyncRevision As Boolean
    Public Property SyncRevision As Boolean
        Get
            Return _SyncRevision
        End Get
        Set(value As Boolean)
            If _SyncRevision = value Then Return
            _SyncRevision = value
            NotifyPropertyChanged(NameOf(SyncRevision))
        End Set
    End Property

    Private _Hidden As Boolean
    Public Property Hidden As Boolean
        Get
            Return _Hidden
        End Get
        Set(value As Boolean)
            If _Hidden = value Then Return
            _Hidden = value
            NotifyPropertyChanged(NameOf(Hidden))
        End Set
    End Property

    Private _AttachToParent As Boolean
    Public Property AttachToParent As Boolean
        Get
            Return _AttachToParent
        End Get
        Set(value As Boolean)
            If _AttachToParent = value Then Return
            _AttachToParent = value
            NotifyPropertyChanged(NameOf(AttachToParent))
        End Set
    End Property

    Private _AttachToItem As Boolean
    Public Property AttachToItem As Boolean
        Get
            Return _AttachToItem
        End Get
        Set(value As Boolean)
            If _AttachToItem = value Then Return
            _AttachToItem = value
            NotifyPropertyChanged(NameOf(AttachToItem))
        End Set
    End Property

    ''' <summary>
    ''' Stored independently of AttachToItem; nothing here clears it when AttachToItem is False.
    ''' </summary>
    Private _AttachToItemPin As Boolean
    Public Property AttachToItemPin As Boolean
        Get
            Return _AttachToItemPin
        End Get
        Set(value As Boolean)
            If _AttachToItemPin = value Then Return
            _AttachToItemPin = value
            NotifyPropertyChanged(NameOf(AttachToItemPin))
        End Set
    End Property

    'TargetFolder
    Private _TargetFolder As Folder
    ''' <summary>
    ''' A Vault web service Folder that starts as Nothing; the shared Equals in the setter treats
    ''' two Nothing values as equal, so clearing an unset folder raises no notification.
    ''' </summary>
    Public Property TargetFolder As Folder
        Get
            Return _TargetFolder
        End Get
        Set(value As Folder)
            If Equals(_TargetFolder, value) Then Return
            _TargetFolder = value
            NotifyPropertyChanged(NameOf(TargetFolder))
        End Set
    End Property

    'CopyProperties
    Private _CopyProperties As ObservableCollection(Of CopyProperty)
    Public Property CopyProperties As ObservableCollection(Of CopyProperty)
        Get
            Return _CopyProperties
        End Get
        Set(value As ObservableCollection(Of CopyProperty))
            ' The guard compares against the current collection instance, so adding or removing
            ' CopyProperty entries raises the collection's CollectionChanged and not this
            ' property's notification.
            If Equals(CopyProperties, value) Then Return
            _CopyProperties = value
            NotifyPropertyChanged(NameOf(CopyProperties))
        End Set
    End Property

    ''' <summary>
    ''' Keeps the enum's default value until a derived constructor assigns one;
    ''' JobProcessorExportImage leaves it untouched.
    ''' </summary>
    Private _AttachmentType As AttachmentType
    Public Property AttachmentType As AttachmentType
        Get
            Return _AttachmentType
        End Get
        Set(value As AttachmentType)
            If _AttachmentType = value Then Return
            _AttachmentType = value
            NotifyPropertyChanged(NameOf(AttachmentType))
        End Set
    End Property

    'NamingSchemes
    Private _NamingSchemes As ObservableCollection(Of NamingSchemeBase)
    Public Property NamingSchemes As ObservableCollection(Of NamingSchemeBase)
        Get
            Return _NamingSchemes
        End Get
        Set(value As ObservableCollection(Of NamingSchemeBase))
            If Equals(NamingSchemes, value) Then Return
            _NamingSchemes = value
            NotifyPropertyChanged(NameOf(NamingSchemes))
        End Set
    End Property

    'NamingScheme
    Private _NamingScheme As NamingSchemeBase
    ''' <summary>
    ''' The selected scheme is not checked against NamingSchemes, so any instance, or Nothing, is
    ''' stored as given.
    ''' </summary>
    Public Property NamingScheme As NamingSchemeBase
        Get
            Return _NamingScheme
        End Get
        Set(value As NamingSchemeBase)
            If Equals(_NamingScheme, value) Then Return
            _NamingScheme = value
            NotifyPropertyChanged(NameOf(NamingScheme))
        End Set
    End Property

    Private _Category As String
    Public Property Category As String
        Get
            Return _Category
        End Get
        Set(value As String)
            ' Comparison is ordinal and case-sensitive: "Drawing" replacing "drawing" counts as a
            ' change and notifies.
            If String.Equals(_Category, value, StringComparison.Ordinal) Then Return
            _Category = value
            NotifyPropertyChanged(NameOf(Category))
        End Set
    End Property

#End Region


End Class
End Namespace
