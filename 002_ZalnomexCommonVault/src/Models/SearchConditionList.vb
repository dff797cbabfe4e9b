' Holds a named set of search conditions for one entity class, with a root folder and flags for
' recursing into subfolders and for including hidden and obsolete items. By default it recurses
' and includes obsolete items but not hidden ones. DeepCopy builds a new instance from the same
' settings.
Imports Zalnomex.Common.Utils.ExtensionMethods

Namespace Models
    Public Class SearchConditionList
        ''' <summary>
        ''' Leaves Name and both class ids Nothing.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(name As String, entityClassId As String, internalEntityClassId As String)
            Me.Name = name
            Me.EntityClassId = entityClassId
            Me.InternalEntityClassId = internalEntityClassId
        End Sub

        Property Name As String
        Property EntityClassId As String
        Property InternalEntityClassId As String
        Property RootFolder As String = String.Empty
        Property RecurceFolders As Boolean = True
        Property IncludeHidden As Boolean = False
        Property IncludeObsolete As Boolean = True
        Property SearchConditions As List(Of SearchCondition) = New List(Of SearchCondition)

        Public Overrides Function ToString() As String
            Return Name
        End Function

        ''' <summary>
        ''' Copies the scalar settings by value. The conditions go through ShallowCopy, so whether
        ''' SearchCondition objects are shared with the original depends on that helper.
        ''' </summary>
        Public Function DeepCopy() As SearchConditionList
            Return New SearchConditionList(Me.Name, Me.EntityClassId, Me.InternalEntityClassId) With {
                .RootFolder = Me.RootFolder,
                .RecurceFolders = Me.RecurceFolders,
                .IncludeHidden = Me.IncludeHidden,
                .IncludeObsolete = Me.IncludeObsolete,
                .SearchConditions = Me.SearchConditions.ShallowCopy()
                }
        End Function
    End Class
End Namespace
