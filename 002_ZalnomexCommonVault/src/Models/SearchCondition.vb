' Holds one search criterion: the property to search, an operator, the text, the property search
' type and a rule. It defaults to a single-property Must rule.
Imports Autodesk.Connectivity.WebServices

Namespace Models
    Public Class SearchCondition
        Public Sub New()
        End Sub

        Public Sub New(propertyName As String)
            Me.PropertyName = propertyName
        End Sub

        Public Sub New(propertyName As String, conditionName As String)
            Me.PropertyName = propertyName
            Me.Name = conditionName
        End Sub

        Property Name As String
        Property PropertyName As String = String.Empty
        Property SearchOperator As Long = 1
        Property SearchText As String
        Property PropertyType As PropertySearchType = PropertySearchType.SingleProperty
        Property SearchRule As SearchRuleType = SearchRuleType.Must

        Public Overrides Function ToString() As String
            ' Name is Nothing when the object is built without a condition name, so ToString can
            ' return Nothing.
            Return Name
        End Function
    End Class
End Namespace
