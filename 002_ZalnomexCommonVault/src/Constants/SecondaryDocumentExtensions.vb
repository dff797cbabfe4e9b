' A shared table that maps each secondary extension to the parent extensions listed for it. The
' shared constructor fills it once. Every name is uppercase with no leading dot.
Namespace Constants
    Public Class SecondaryDocumentExtensions

        Public Class Extension
            Public Property Name As String = String.Empty
            ''' <summary>
            ''' Each instance starts with its own empty list, so a default Extension has a non-null
            ''' Parents.
            ''' </summary>
            Public Property Parents As Generic.List(Of String) = New Generic.List(Of String)
        End Class

        ''' <summary>
        ''' Public and not ReadOnly, so callers can add to, remove from or replace this list at run
        ''' time.
        ''' </summary>
        Public Shared Extensions As Generic.List(Of Extension)

        ''' <summary>
        ''' Runs once, before the class's shared members are first used. The list is built in a
        ''' local variable and only assigned to Extensions at the end.
        ''' </summary>
        Shared Sub New()
            Dim SecondaryDocumentExtensions As New Generic.List(Of Extension)

            ' PDF, PDF3D(not for IPT),
            SecondaryDocumentExtensions.Add(New Extension() With {.Name = "PDF", .Parents = New List(Of String)({"IDW", "DWG"})})
            SecondaryDocumentExtensions.Add(New Extension() With {.Name = "PDF3D", .Parents = New List(Of String)({"IDW", "DWG"})})

            ' DXF (only for SheetMetal parts -IPT- & AutoCAD -DWG-, IDW is being used to generate DXF)
            SecondaryDocumentExtensions.Add(New Extension() With {.Name = "DXF", .Parents = New List(Of String)({"IDW", "DWG", "IPT"})})

            ' DWG, DWF, DWFX
            SecondaryDocumentExtensions.Add(New Extension() With {.Name = "DWG", .Parents = New List(Of String)({"IDW", "DWG"})})
            ' List.Contains compares case-sensitively, so for this DWF entry
            ' Parents.Contains("ipt") is False while Parents.Contains("IPT") is True.
            SecondaryDocumentExtensions.Add(New Extension() With {.Name = "DWF", .Parents = New List(Of String)({"IDW", "DWG", "IPT", "IAM", "IPN"})})
            SecondaryDocumentExtensions.Add(New Extension() With {.Name = "DWFX", .Parents = New List(Of String)({"IDW", "DWG", "IPT", "IAM", "IPN"})})

            ' STP, SAT, IGS
            SecondaryDocumentExtensions.Add(New Extension() With {.Name = "STP", .Parents = New List(Of String)({"IPT", "IAM"})})
            SecondaryDocumentExtensions.Add(New Extension() With {.Name = "SAT", .Parents = New List(Of String)({"IPT", "IAM"})})
            SecondaryDocumentExtensions.Add(New Extension() With {.Name = "IGS", .Parents = New List(Of String)({"IPT", "IAM"})})

            ' After this point the table holds nine entries.
            Extensions = SecondaryDocumentExtensions
        End Sub

    End Class
End Namespace
