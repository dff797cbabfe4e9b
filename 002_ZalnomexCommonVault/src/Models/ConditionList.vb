' Groups conditions and records whether all of them or any of them must hold, through
' ListValidation.
Imports System.Collections.ObjectModel
Imports PropertyChanged
Imports Zalnomex.Common.Models

Namespace Models
    <AddINotifyPropertyChangedInterface>
    Public Class ConditionList
        Inherits ConfigurationBase
        Implements ICloneable

        Public Property Conditions As ObservableCollection(Of Condition)
        Public Property ListValidation As Zalnomex.Common.Enums.AllOrAny

        ''' <summary>
        ''' Both constructors create the Conditions collection, so it is empty rather than Nothing
        ''' after construction.
        ''' </summary>
        Sub New()
            Conditions = New ObservableCollection(Of Condition)
        End Sub

        Sub New(name As String)
            MyBase.New(name)
            Conditions = New ObservableCollection(Of Condition)
        End Sub

        ''' <summary>
        ''' Clones each condition through Condition.Clone and then copies ListValidation. The new
        ''' list is built from Name alone, so other ConfigurationBase values are not copied.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Dim conditionListClone = New ConditionList(Name)
            For Each condition As Condition In Conditions
                ' DirectCast is needed because ICloneable.Clone returns Object.
                conditionListClone.Conditions.Add(DirectCast(condition.Clone, Condition))
            Next
            conditionListClone.ListValidation = ListValidation

            Return conditionListClone
        End Function
    End Class
End Namespace
