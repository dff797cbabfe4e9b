' Pairs a Vault numbering scheme with its name, which is copied once at construction and not
' updated if Scheme is reassigned.
Imports Autodesk.Connectivity.WebServices

Namespace Models
    Public Class NumberingScheme
        Public Property SchemeName As String
        Public Property Scheme As NumSchm

        Sub New(numberingScheme As NumSchm)
            Me.SchemeName = numberingScheme.Name
            Me.Scheme = numberingScheme
        End Sub
    End Class
End Namespace
