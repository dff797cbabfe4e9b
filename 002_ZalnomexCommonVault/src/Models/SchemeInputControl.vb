' Pairs a WPF control with a numbering scheme field; both references are fixed at construction.
Imports System.Windows.Controls
Imports Autodesk.Connectivity.WebServices

Namespace Models
Public Class SchemeInputControl
    Public ReadOnly Control As Control
    Public ReadOnly NumSchemeField As NumSchmField

    Public Sub New(control As Control, numSchemeField As NumSchmField)
        Me.Control = control
        Me.NumSchemeField = numSchemeField
    End Sub

End Class
End Namespace
