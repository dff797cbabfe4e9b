' Abstract menu item for launching a process. It holds candidate path and argument schemes, one
' current scheme of each kind, and a window style.
Imports System.Collections.ObjectModel

Namespace Models
Public MustInherit Class QuickProcessBase
    Inherits MenuItem

    Public Sub New()
        PathSchemes = New ObservableCollection(Of PathSchemeBase)
        ArgumentSchemes = New ObservableCollection(Of PathSchemeBase)
        WindowStyle = ProcessWindowStyle.Normal
    End Sub

    ''' <summary>
    ''' Repeats the defaults of the parameterless constructor, so any new default must be added to
    ''' both constructors.
    ''' </summary>
    Public Sub New(name As String, displayName As String)
        MyBase.New(name, displayName)
        PathSchemes = New ObservableCollection(Of PathSchemeBase)
        ArgumentSchemes = New ObservableCollection(Of PathSchemeBase)
        WindowStyle = ProcessWindowStyle.Normal
    End Sub

    Public Property PathSchemes As ObservableCollection(Of PathSchemeBase)
    ''' <summary>
    ''' Neither constructor sets this, so it is Nothing until assigned, and nothing here requires it
    ''' to be one of the PathSchemes.
    ''' </summary>
    Public Property PathScheme As PathSchemeBase

    Public Property ArgumentSchemes As ObservableCollection(Of PathSchemeBase)
    Public Property ArgumentScheme As PathSchemeBase

    Public Property WindowStyle As ProcessWindowStyle

End Class
End Namespace
