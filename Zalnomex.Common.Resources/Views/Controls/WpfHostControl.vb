Imports System.Windows.Forms
Imports System.Windows.Forms.Integration

Namespace Views.Controls
    ''' <summary>
    ''' Windows Forms control that shows a WPF view, for hosts that take Windows Forms controls
    ''' (such as detail tabs). The WPF host inside is made on first use, so the control can be
    ''' created where WPF is not available.
    ''' </summary>
    Public Class WpfHostControl
        Inherits UserControl

        ''' <summary>
        ''' Typed as a plain control so that creating this control needs no WPF assembly.
        ''' </summary>
        Private _elementHost As Control

        ''' <summary>
        ''' The host of the WPF view; its Child is Nothing until a view is loaded.
        ''' </summary>
        Public ReadOnly Property ElementHost As ElementHost
            Get
                If _elementHost Is Nothing Then
                    _elementHost = New ElementHost With {.Dock = DockStyle.Fill}
                    Controls.Add(_elementHost)
                End If
                Return DirectCast(_elementHost, ElementHost)
            End Get
        End Property

        ''' <summary>
        ''' Shows the WPF view, replacing the one shown before.
        ''' </summary>
        Public Sub LoadControl(view As System.Windows.UIElement)
            ElementHost.Child = view
        End Sub

    End Class
End Namespace
