' Looks up the latest Vault file at a local path and copies its property values into name/value
' pairs, skipping the definition whose display name is "Thumbnail". The constructor first turns
' the local path into a Vault path. It then sets Exists from whether a file with a name came back,
' and reads properties only in that case.
Namespace Models.DocumentData
    Public Class VaultEntity

        Property Exists As Boolean = False
        Property File As Autodesk.Connectivity.WebServices.File
        Property VaultProperties As List(Of VaultProperty) = New List(Of VaultProperty)
        Property FullName As String = String.Empty

        Public Sub New(fname As String)
            Dim vser = Services.VaultService.Instance
            ' Turns a local path into Vault form, e.g. WorkFolder "C:\Work\" and "C:\Work\A\b.ipt"
            ' give "$/A/b.ipt".
            Dim newFname = fname.Replace(vser.WorkFolder, "$/").Replace("\", "/")
            Me.FullName = newFname
            Me.File = vser.Connection.WebServiceManager.DocumentService.FindLatestFilesByPaths({newFname}).FirstOrDefault()
            If Me.File IsNot Nothing AndAlso Me.File.Name IsNot Nothing Then
                Me.Exists = True

                ' Uses the file property definitions indexed as vser("FILE"), minus Thumbnail, so
                ' the request names every other definition.
                Dim propInsts = vser.Connection.WebServiceManager.PropertyService.GetProperties("FILE", New Long() {Me.File.Id}, (From pd1 In vser("FILE") Where Not pd1.DispName = "Thumbnail" Select pd1.Id).ToArray()).ToList
                For Each pi In propInsts
                    Dim val = pi.Val
                    ' Null values become empty strings, so Value is never Nothing.
                    If val Is Nothing Then
                        val = String.Empty
                    End If
                    Me.VaultProperties.Add(New VaultProperty With {
                        .Name = (From vp In vser("FILE") Where vp.Id = pi.PropDefId).First.DispName,
                        .Value = val
                        })
                Next
            Else
                Me.Exists = False
            End If
        End Sub
        ''' <summary>
        ''' Leaves Exists False and File Nothing, with no lookup.
        ''' </summary>
        Public Sub New()
        End Sub
    End Class
End Namespace
