Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports PropertyChanged

Namespace Models
    ''' <summary>
    ''' Base of every configuration model. Name is the fixed key of the configuration's type (for
    ''' example "Inventor pdf"), DisplayName the name the user sees; Id tells two configurations
    ''' apart and survives a save. Auto-properties raise PropertyChanged through the weaver.
    ''' </summary>
    Public Class ConfigurationBase
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Properties"
        ''' <summary>
        ''' A new configuration gets a new id; a loaded one keeps the id it was saved with.
        ''' </summary>
        Public Property Id As String = Guid.NewGuid().ToString()

        Public Property Name As String

        Public Property DisplayName As String

        Public Property Description As String

        ''' <summary>
        ''' A configuration is in use until it is switched off: a job type the job processor has
        ''' registered stays supported until the job list marks it inactive.
        ''' </summary>
        Public Property IsActive As Boolean = True
#End Region

#Region "Constructors"
        Public Sub New()
        End Sub

        ''' <summary>
        ''' The display name starts as the name; subclasses that pass a fixed type key set it
        ''' afterwards.
        ''' </summary>
        Public Sub New(name As String)
            Me.New(name, name)
        End Sub

        Public Sub New(name As String, displayName As String)
            Me.Name = name
            Me.DisplayName = displayName
        End Sub
#End Region

#Region "Property changed"
        ''' <summary>
        ''' Called from a property's setter, the property's own name is used.
        ''' </summary>
        Protected Sub OnPropertyChanged(<CallerMemberName> Optional propertyName As String = Nothing)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

        Protected Sub NotifyPropertyChanged(<CallerMemberName> Optional propertyName As String = Nothing)
            OnPropertyChanged(propertyName)
        End Sub

        Protected Sub RaisePropertyChanged(<CallerMemberName> Optional propertyName As String = Nothing)
            OnPropertyChanged(propertyName)
        End Sub

        <SuppressPropertyChangedWarnings>
        Protected Sub OnAutoPropertyChanged(<CallerMemberName> Optional propertyName As String = Nothing)
            OnPropertyChanged(propertyName)
        End Sub
#End Region

    End Class
End Namespace
