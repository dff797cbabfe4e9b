Namespace Models
    ''' <summary>
    ''' A file extension in a configuration, for example "pdf".
    ''' </summary>
    Public Class FileExtension

        Public Property Extension As String

        Public Sub New()
        End Sub

        Public Sub New(extension As String)
            Me.Extension = extension
        End Sub

        Public Overrides Function ToString() As String
            Return Extension
        End Function
    End Class
End Namespace
