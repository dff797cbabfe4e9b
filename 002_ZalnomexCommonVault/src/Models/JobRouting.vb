' Configuration that holds a list of job routers typed as Object. The setter runs any non-null
' list through ToCommonConfigurations. The getter creates an empty list when none is set, and it
' converts the list again whenever the first element is not already a JobRouter.
Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Utils.ExtensionMethods
Imports Zalnomex.Common.Vault.Services

Namespace Models
Public Class JobRouting
    Inherits ConfigurationBase

    Private Property _jobRouters As ObservableCollection(Of Object)

    Property JobRouters As ObservableCollection(Of Object)
        Get
            If Me._jobRouters Is Nothing Then Me._jobRouters = New ObservableCollection(Of Object)
            ' Only the first element is inspected. A list that starts with a JobRouter is returned
            ' unchanged, whatever its later items are, and an empty list is never converted.
            If Not Me._jobRouters.IsNullOrEmpty AndAlso TypeOf Me._jobRouters.First IsNot JobRouter Then
                Me._jobRouters = ToCommonConfigurations(Me._jobRouters)
            End If
            Return Me._jobRouters
        End Get
        Set(value As ObservableCollection(Of Object))
            If Object.Equals(Me.JobRouters, value) Then Return
            Me._jobRouters = value
            If Me._jobRouters IsNot Nothing Then
                Me._jobRouters = ToCommonConfigurations(Me._jobRouters)
            End If
        End Set
    End Property

    Public Sub New()
        MyBase.New("JobRouting", "JobRouting")
    End Sub
End Class
End Namespace
