Imports System.Windows.Markup

Namespace Views.Resources
    ''' <summary>
    ''' Markup extension for user-interface texts, written {Loc Key}. The tree holds no translated
    ''' texts, so the text shown is the key itself.
    ''' </summary>
    <MarkupExtensionReturnType(GetType(String))>
    Public Class Loc
        Inherits MarkupExtension

        Public Sub New()
        End Sub

        Public Sub New(key As String)
            Me.Key = key
        End Sub

        <ConstructorArgument("key")>
        Public Property Key As String

        Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
            Return Key
        End Function
    End Class
End Namespace
