Imports System.Drawing

''' <summary>
''' The product's 16x16 icons. The art is not in this tree, so each icon is a blank (transparent)
''' placeholder of the right size; every read returns a new bitmap the caller may change or
''' dispose.
''' </summary>
Public NotInheritable Class Icons

    ''' <summary>
    ''' The private constructor means no instance can be made, so the icons are reached only through
    ''' the shared properties.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Each call allocates a new 16 by 16 bitmap, and every property below goes through it, so all
    ''' icons share the same size and content.
    ''' </summary>
    Private Shared Function Placeholder() As Bitmap
        Return New Bitmap(16, 16)
    End Function

    ''' <summary>
    ''' Two reads of the same property return two different objects, so comparing them by reference
    ''' is never equal.
    ''' </summary>
    Public Shared ReadOnly Property Add_Gray_16x16 As Bitmap
        Get
            Return Placeholder()
        End Get
    End Property

    Public Shared ReadOnly Property Attachment_Black_16x16 As Bitmap
        Get
            Return Placeholder()
        End Get
    End Property

    Public Shared ReadOnly Property Bom_Inseparable_16x16 As Bitmap
        Get
            Return Placeholder()
        End Get
    End Property

    Public Shared ReadOnly Property Bom_Normal_16x16 As Bitmap
        Get
            Return Placeholder()
        End Get
    End Property

    Public Shared ReadOnly Property Bom_Phantom_16x16 As Bitmap
        Get
            Return Placeholder()
        End Get
    End Property

    Public Shared ReadOnly Property Bom_Purchased_16x16 As Bitmap
        Get
            Return Placeholder()
        End Get
    End Property

    Public Shared ReadOnly Property Bom_Reference_16x16 As Bitmap
        Get
            Return Placeholder()
        End Get
    End Property

    ''' <summary>
    ''' Like the others, this builds a fresh bitmap on every read; a caller that needs it often can
    ''' keep one instance instead of allocating again.
    ''' </summary>
    Public Shared ReadOnly Property Fenlatra_C_16x16 As Bitmap
        Get
            Return Placeholder()
        End Get
    End Property

    Public Shared ReadOnly Property Folder_Vault_16x16 As Bitmap
        Get
            Return Placeholder()
        End Get
    End Property

    Public Shared ReadOnly Property Folder_Vault_GoToWorkFolder_16x16 As Bitmap
        Get
            Return Placeholder()
        End Get
    End Property

    Public Shared ReadOnly Property New_Yellow_16x16 As Bitmap
        Get
            Return Placeholder()
        End Get
    End Property

    Public Shared ReadOnly Property NumberingScheme_16x16 As Bitmap
        Get
            Return Placeholder()
        End Get
    End Property

    ''' <summary>
    ''' Each read holds a new Bitmap, which is IDisposable, so a bitmap that is not kept should be
    ''' disposed by whoever read it.
    ''' </summary>
    Public Shared ReadOnly Property View_Options_16x16 As Bitmap
        Get
            Return Placeholder()
        End Get
    End Property

End Class
