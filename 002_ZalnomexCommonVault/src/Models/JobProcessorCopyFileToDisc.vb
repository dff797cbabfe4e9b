' Holds the settings for a job that copies a file to a folder on disc: a target path, whether the
' folder structure is recreated, whether all users get full access, and the lists of naming and
' path schemes with one selected scheme from each. Every setter stores a new value only when it
' differs from the current one, then raises NotifyPropertyChanged from the base class, so bound
' views refresh only on real changes. The constructor runs the base constructor first, then
' creates both scheme lists, so the lists are not Nothing after construction while both selected
' schemes start as Nothing.
Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Vault.Enums

Namespace Models
Public Class JobProcessorCopyFileToDisc
    Inherits JobProcessorBase

#Region "Constructor"
    Public Sub New()
        ' The first argument is the configuration name and the second the job name, both handed to
        ' JobProcessorBase before any property here is set.
        MyBase.New("Entity to disc - file", "EntityToDisc.File")

        ' The field already defaults to False, so this assignment meets the equality guard and
        ' raises no notification; it only makes the default explicit.
        SetAllUsersFullAccess = False

        ' Replacing Nothing with a new collection passes the guard, so each of these two lines
        ' raises one change notification.
        NamingSchemes = new ObservableCollection(Of NamingSchemeBase)
        PathSchemes = New ObservableCollection(Of PathSchemeBase)
    End Sub
#End Region

#Region "Properties"
    Private _TargetPath As String
    Public Property TargetPath As String
        Get
            Return _TargetPath
        End Get
        Set(value As String)
            ' Ordinal comparison is case-sensitive, so a change of letter case alone still
            ' notifies, while assigning Nothing over Nothing does not.
            If String.Equals(_TargetPath, value, StringComparison.Ordinal) Then Return
            _TargetPath = value
            NotifyPropertyChanged(NameOf(TargetPath))
        End Set
    End Property

    Private _DuplicateFolderStructure As Boolean
    Public Property DuplicateFolderStructure As Boolean
        Get
            Return _DuplicateFolderStructure
        End Get
        Set(value As Boolean)
            If _DuplicateFolderStructure = value Then Return
            _DuplicateFolderStructure = value
            NotifyPropertyChanged(NameOf(DuplicateFolderStructure))
        End Set
    End Property

    Private _SetAllUsersFullAccess As Boolean
    Public Property SetAllUsersFullAccess As Boolean
        Get
            Return _SetAllUsersFullAccess
        End Get
        Set(value As Boolean)
            If _SetAllUsersFullAccess = value Then Return
            _SetAllUsersFullAccess = value
            NotifyPropertyChanged(NameOf(SetAllUsersFullAccess))
        End Set
    End Property

    'NamingSchemes
    Private _NamingSchemes As ObservableCollection(Of NamingSchemeBase)
    Public Property NamingSchemes As ObservableCollection(Of NamingSchemeBase)
        Get
            Return _NamingSchemes
        End Get
        Set(value As ObservableCollection(Of NamingSchemeBase))
            ' The shared Equals treats two Nothing values as equal and otherwise compares
            ' collection references, so adding or removing schemes raises only the collection's
            ' own CollectionChanged, never this property's notification.
            If Equals(NamingSchemes, value) Then Return
            _NamingSchemes = value
            NotifyPropertyChanged(NameOf(NamingSchemes))
        End Set
    End Property

    'NamingScheme
    Private _NamingScheme As NamingSchemeBase
    ''' <summary>
    ''' The selected scheme is not checked against NamingSchemes; any instance, or Nothing, is
    ''' stored as given, and the same holds for PathScheme.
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

    'PathSchemes
    Private _PathSchemes As ObservableCollection(Of PathSchemeBase)
    Public Property PathSchemes As ObservableCollection(Of PathSchemeBase)
        Get
            Return _PathSchemes
        End Get
        Set(value As ObservableCollection(Of PathSchemeBase))
            If Equals(PathSchemes, value) Then Return
            _PathSchemes = value
            NotifyPropertyChanged(NameOf(PathSchemes))
        End Set
    End Property

    'PathScheme
    Private _PathScheme As PathSchemeBase
    Public Property PathScheme As PathSchemeBase
        Get
            Return _PathScheme
        End Get
        Set(value As PathSchemeBase)
            If Equals(_PathScheme, value) Then Return
            _PathScheme = value
            NotifyPropertyChanged(NameOf(PathScheme))
        End Set
    End Property
#End Region

End Class
End Namespace
