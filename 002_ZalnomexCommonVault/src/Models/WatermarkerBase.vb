' Configuration entry that holds watermark settings: naming schemes with a selected one, a text
' prompt flag, opacity, layering, font size, color, font name, font type and angle. Every setter
' compares the new value with the stored one and returns early when they are equal, so
' OnPropertyChanged fires only on real changes. The constructor fills in defaults through these
' setters and then sets the display name.
Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Enums

Namespace Models
Public Class WatermarkerBase
    Inherits ConfigurationBase
    Public Property NamingSchemes As ObservableCollection(Of NamingSchemeBase)
        Get
            Return _NamingSchemes
        End Get
        Set(value As ObservableCollection(Of NamingSchemeBase))
            ' ObservableCollection does not override Equals, so this is a reference check; a
            ' different collection with the same items still notifies.
            If Equals(NamingSchemes, value) Then Return
            _NamingSchemes = value
            OnPropertyChanged()
        End Set
    End Property


    Private _NamingSchemes As ObservableCollection(Of NamingSchemeBase)
    Public Property NamingScheme As NamingSchemeBase
        Get
            Return _NamingScheme
        End Get
        Set(value As NamingSchemeBase)
            If Equals(_NamingScheme, value) Then Return
            _NamingScheme = value
            OnPropertyChanged()
        End Set
    End Property

    Private _NamingScheme As NamingSchemeBase

    Public Property AskForText As Boolean
        Get
            Return _AskForText
        End Get
        Set(value As Boolean)
            If _AskForText = value Then Return
            _AskForText = value
            OnPropertyChanged()
        End Set
    End Property
    Private _AskForText As Boolean


    ''' <summary>
    ''' No range is enforced here; any Single is stored as given, and the constructor default is
    ''' 0.8.
    ''' </summary>
    Public Property Opacity As Single
        Get
            Return _Opacity
        End Get
        Set(value As Single)
            If _Opacity = value Then Return
            _Opacity = value
            OnPropertyChanged()
        End Set
    End Property
    Private _Opacity As Single


    Public Property TextUnderContent As Boolean
        Get
            Return _TextUnderContent
        End Get
        Set(value As Boolean)
            If _TextUnderContent = value Then Return
            _TextUnderContent = value
            OnPropertyChanged()
        End Set
    End Property
    Private _TextUnderContent As Boolean

    Public Property FontSize As Single
        Get
            Return _FontSize
        End Get
        Set(value As Single)
            If _FontSize = value Then Return
            _FontSize = value
            OnPropertyChanged()
        End Set
    End Property
    Private _FontSize As Single


    Public Property FontColor As Drawing.Color
        Get
            Return _FontColor
        End Get
        Set(value As Drawing.Color)
            ' Color is a structure, so Equals uses Color's own value comparison rather than
            ' identity.
            If Equals(_FontColor, value) Then Return
            _FontColor = value
            OnPropertyChanged()
        End Set
    End Property
    Private _FontColor As Drawing.Color

    Public Property SelectedFont As String
        Get
            Return _SelectedFont
        End Get
        Set(value As String)
            ' String.Equals is ordinal and case sensitive, so changing only the letter case still
            ' notifies; two Nothing values count as equal.
            If String.Equals(_SelectedFont, value) Then Return
            _SelectedFont = value
            OnPropertyChanged()
        End Set
    End Property
    Private _SelectedFont As String

    Public Property Angle As Integer
        Get
            Return _Angle
        End Get
        Set(value As Integer)
            If _Angle = value Then Return
            _Angle = value
            OnPropertyChanged()
        End Set
    End Property
    Private _Angle As Integer

    Public Property SelectedFontType As FontType
        Get
            Return _SelectedFontType
        End Get
        Set(value As FontType)
            If _SelectedFontType = value Then Return
            _SelectedFontType = value
            OnPropertyChanged()
        End Set
    End Property
    Private _SelectedFontType As FontType

    Public Sub New(displayName As String)
        MyBase.New("WatermarkerBase")
        ' Each default goes through its setter, so the field's starting value decides what
        ' notifies: NamingSchemes goes from Nothing to a new collection and notifies, while
        ' AskForText and TextUnderContent are already False and return early without notifying.
        NamingSchemes = New ObservableCollection(Of NamingSchemeBase)
        AskForText = False
        Opacity = 0.8F
        TextUnderContent = False
        FontSize = 50.0F
        ' New Drawing.Color() is the structure's default value, not a named color.
        FontColor = New Drawing.Color()
        SelectedFont = "Courier-Bold"
        Angle = 180
        SelectedFontType = Enums.FontType.Arial
        ' DisplayName is set last, after the base was built with the fixed name WatermarkerBase.
        Me.DisplayName = displayName

    End Sub
End Class
End Namespace
