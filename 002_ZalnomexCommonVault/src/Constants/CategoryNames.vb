' Holds category names as string constants. The values are spelled exactly as they must appear, so
' spacing and angle brackets matter.
Namespace Constants
Public Class CategoryNames
    ''' <summary>
    ''' The member name is bracketed because Default is a Visual Basic keyword, and the value itself
    ''' keeps its angle brackets.
    ''' </summary>
    Public Const [Default] As String = "<Default>"
    Public Const Office As String = "Office"
    Public Const Engineering As String = "Engineering"
    Public Const Base As String = "Base"
    ''' <summary>
    ''' Unlike the member name, the value has a space between its words, as Electrical Project below
    ''' does.
    ''' </summary>
    Public Const DesignRepresentation As String = "Design Representation"
    Public Const [Standard] As String = "Standard"
    Public Const Folder As String = "Folder"
    Public Const Project As String = "Project"
    Public Const Assembly As String = "Assembly"
    Public Const Document As String = "Document"
    Public Const Electrical As String = "Electrical"
    Public Const ElectricalProject As String = "Electrical Project"
    Public Const [General] As String = "General"
    Public Const Part As String = "Part"
    Public Const Process As String = "Process"
    Public Const Product As String = "Product"
    Public Const Purchased As String = "Purchased"

End Class
End Namespace
