' Holds the configuration for a job: a priority that defaults to 100, condition lists, parameters
' and an optional icon. Observable collections let bound views see items added or removed.
Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Models

Namespace Models
    Public Class JobBase
        Inherits ConfigurationBase

        Public Property Priority() As Integer = 100

        Public Property ConditionLists As New ObservableCollection(Of ConditionList)

        Public Property Parameters As New ObservableCollection(Of JobParameter)

        Public Property Icon As Byte()

        Public Sub New()
        End Sub

        Public Sub New(ByVal name As String)
            MyBase.New(name)
        End Sub

        Public Sub New(ByVal name As String, ByVal description As String)
            ' Runs the name constructor first, then sets Description on the base.
            Me.New(name)
            MyBase.Description = description
        End Sub
    End Class
End Namespace
