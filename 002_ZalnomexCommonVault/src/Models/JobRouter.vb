' Configuration entry that holds source (From) and target (To) file-server and data-server
' strings, a user name and password, a Boolean flag and a list of job names. Each string setter
' other than the password's skips an assignment that equals the stored value under ordinal
' comparison. The constructor leaves the user name and the four server fields as Nothing. It
' starts the password as an empty string and the job-name list as an empty collection.
Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Models

Namespace Models
Public Class JobRouter
    Inherits ConfigurationBase

    Private _UserName As String
    Public Property UserName As String
        Get
            Return Me._UserName
        End Get
        Set(ByVal value As String)
            ' The comparison is ordinal and therefore case-sensitive, so a value that differs from
            ' the stored one only in letter case is still stored.
            If String.Equals(Me._UserName, value, StringComparison.Ordinal) Then Return
            Me._UserName = value
        End Set
    End Property
    
    ''' <summary>
    ''' Auto-property with no equality guard; the constructor sets it to an empty string rather than
    ''' Nothing.
    ''' </summary>
    Property UserPassword As String

    Private _FromFileServer As String
    Property FromFileServer As String
        Get
            Return Me._FromFileServer
        End Get
        Set(value As String)
            If String.Equals(Me._FromFileServer, value, StringComparison.Ordinal) Then Return
            Me._FromFileServer = value
        End Set
    End Property

    Private _FromDataServer As String
    Property FromDataServer As String
        Get
            Return Me._FromDataServer
        End Get
        Set(value As String)
            If String.Equals(Me._FromDataServer, value, StringComparison.Ordinal) Then Return
            Me._FromDataServer = value
        End Set
    End Property

    Private _ToFileServer As String
    Property ToFileServer As String
        Get
            Return Me._ToFileServer
        End Get
        Set(value As String)
            If String.Equals(Me._ToFileServer, value, StringComparison.Ordinal) Then Return
            Me._ToFileServer = value
        End Set
    End Property

    Private _ToDataServer As String
    Property ToDataServer As String
        Get
            Return Me._ToDataServer
        End Get
        Set(value As String)
            If String.Equals(Me._ToDataServer, value, StringComparison.Ordinal) Then Return
            Me._ToDataServer = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to False because nothing in the constructor sets it.
    ''' </summary>
    Private _OnlySpecifiedJobs As Boolean
    Property OnlySpecifiedJobs As Boolean
        Set(value As Boolean)
            If Me._OnlySpecifiedJobs = value Then Return
            Me._OnlySpecifiedJobs = value
        End Set
        Get
            Return Me._OnlySpecifiedJobs
        End Get
    End Property

    ''' <summary>
    ''' The collection can be replaced from outside. The constructor supplies an empty one so
    ''' callers can add names without a null check, unless it is later set to Nothing.
    ''' </summary>
    Property JobNames As ObservableCollection(Of JobNameBase)

    Public Sub New()
        ' Both base arguments are the fixed string JobRouter, so every instance gets the same
        ' configuration name and description.
        MyBase.New("JobRouter", "JobRouter")
        Me.UserPassword = String.Empty
        Me.JobNames = New ObservableCollection(Of JobNameBase)
    End Sub

End Class
End Namespace
