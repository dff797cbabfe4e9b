' Shared settings for scheduled jobs: priority, parameters, interval, execution date and time, and
' a read-only flag. Change notification is added by the PropertyChanged weaver. Both constructors
' apply the same defaults: priority 100, an empty parameter list, interval 30, today's local date
' as text, time 00:00 and not read-only.
Imports System.Collections.ObjectModel
Imports PropertyChanged
Imports Zalnomex.Common.Models

Namespace Models
<AddINotifyPropertyChangedInterface>
Public Class JobScheduledBase
    Inherits ConfigurationBase

    Public Property Priority As Integer
    Public Property Parameters As ObservableCollection(Of JobParameter)
    Public Property ExecutionInterval As Integer
    Public Property ExecutionDate As String
    Public Property ExecutionTime As String

    Public Property IsReadOnly As Boolean

    Public Sub New()
        Me.Priority = 100
        Me.Parameters = New ObservableCollection(Of JobParameter)
        Me.ExecutionInterval = 30
        ' Builds year-month-day text and pads month and day to two digits, so month 3 becomes 03
        ' while month 11 stays 11. The result is a string, not a DateTime.
        Me.ExecutionDate = CStr(DateTime.Now.Year & "-" & If((DateTime.Now.Month <= 9), "0" & CStr(DateTime.Now.Month), DateTime.Now.Month) & "-" & If((DateTime.Now.Day <= 9), "0" & CStr(DateTime.Now.Day), DateTime.Now.Day))
        Me.ExecutionTime = "00:00"
        Me.IsReadOnly = False
    End Sub

    ''' <summary>
    ''' Sets the same defaults as the parameterless constructor, so a change to one constructor
    ''' needs the same change in the other.
    ''' </summary>
    Public Sub New(configurationName As String, description As String)
        MyBase.New(configurationName, description)
        Me.Priority = 100
        Me.Parameters = New ObservableCollection(Of JobParameter)
        Me.ExecutionInterval = 30
        Me.ExecutionDate = CStr(DateTime.Now.Year & "-" & If((DateTime.Now.Month <= 9), "0" & CStr(DateTime.Now.Month), DateTime.Now.Month) & "-" & If((DateTime.Now.Day <= 9), "0" & CStr(DateTime.Now.Day), DateTime.Now.Day))
        Me.ExecutionTime = "00:00"
        Me.IsReadOnly = False
    End Sub
End Class
End Namespace
