' Configures a menu item that collects attachments. It has switches for recursion, state and
' revision checks, zipping and copying to a target. Condition lists filter parents and
' attachments, and a naming scheme is picked from a list. The constructors pass a type name and a
' display name to MenuItem.
Imports System.Collections.ObjectModel

Namespace Models
Public Class AttachmentCollectorBase
    Inherits MenuItem

#Region "Properties"
    Public Property Recurce As Boolean

    ''' <summary>
    ''' Both checks are on unless a caller turns them off.
    ''' </summary>
    Public Property ValidateState As Boolean = True

    Public Property ValidateRevision As Boolean = True

    Public Property Zip As Boolean

    Public Property ZipToFlatList As Boolean

    Public Property CopyToTarget As Boolean

    Public Property CopyToTargetPath As String

    Public Property ParentPropertyConditionLists As New ObservableCollection(Of ConditionList)

    Public Property AttachmentPropertyConditionLists As New ObservableCollection(Of ConditionList)

    Public Property NamingSchemes As New ObservableCollection(Of NamingSchemeBase)

    Public Property NamingScheme As NamingSchemeBase

#End Region

#Region "Constructor"
    ''' <summary>
    ''' Without a display name, only the type name reaches the base.
    ''' </summary>
    Public Sub New()
        MyBase.New("AttachmentCollectorBase")
    End Sub

    Public Sub New(displayName As String)
        MyBase.New("AttachmentCollectorBase", displayName)
    End Sub

    ''' <summary>
    ''' Derived classes pass their own type name through this overload.
    ''' </summary>
    Public Sub New(name As String, displayName As String)
        MyBase.New(name, displayName)
    End Sub
#End Region
End Class
End Namespace
