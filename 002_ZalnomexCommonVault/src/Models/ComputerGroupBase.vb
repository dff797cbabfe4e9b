' Describes a named group of computers whose member ids are held as strings, with a check flag
' raised through the property-changed weaving.
Imports System.Collections.ObjectModel
Imports Newtonsoft.Json
Imports PropertyChanged
Imports Zalnomex.Common.Models

Namespace Models
    ''' <summary>
    ''' Base class for all computergroup classes
    ''' </summary>
    <AddINotifyPropertyChangedInterface>
    Public Class ComputerGroupBase
        Inherits ConfigurationBase

        ''' <summary>
        ''' JsonIgnore leaves the check state out of Newtonsoft serialization, so it is not saved
        ''' with the group.
        ''' </summary>
        <JsonIgnore>
        Public Property IsChecked As Boolean
        Public Property ComputerMemberIds As New ObservableCollection(Of String)

        Public Sub New(displayName As String)
            MyBase.New("ComputerGroupBase")
            Me.DisplayName = displayName
        End Sub

        ''' <summary>
        ''' Builds a new group from DisplayName, Description, Id and IsActive only.
        ''' </summary>
        Public Function Clone() As ComputerGroupBase
            Dim computerGroup As New ComputerGroupBase(Me.DisplayName) With {.Description = Me.Description, .Id = Me.Id, .IsActive = IsActive}
            Return computerGroup
        End Function
    End Class
End Namespace
