' Holds one row of a paste comparison: the Vault property definition, the value the target
' currently has, the value taken from a copied data card property, and a flag for whether to write
' it. The constructor fills every field from a DataCardPropertyCopy and pre-ticks Paste only when
' the two values differ. Each setter stores a value only when it differs from the stored one.
Imports System.ComponentModel

Namespace Models

    Public Class DataCardPropertyPaste
        Implements INotifyPropertyChanged

#Region "Events"

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region

#Region "Properties"

        ''' <summary>
        ''' Value the target holds before pasting, as passed to the constructor.
        ''' </summary>
        Public Property CurrentValue As Object
            Get
                Return _CurrentValue
            End Get
            Set(value As Object)
                ' Object.Equals accepts Nothing on either side, so clearing or setting a missing
                ' value never throws here.
                If Object.Equals(_CurrentValue, value) Then
                    Return
                End If
                _CurrentValue = value
            End Set
        End Property
        Private _CurrentValue As Object

        ''' <summary>
        ''' Value taken from the copied property; it is what gets written when Paste is True.
        ''' </summary>
        Public Property NewValue As Object
            Get
                Return _NewValue
            End Get
            Set(value As Object)
                If Object.Equals(_NewValue, value) Then
                    Return
                End If
                _NewValue = value
            End Set
        End Property
        Private _NewValue As Object

        ''' <summary>
        ''' Decides whether this property is written during the paste.
        ''' </summary>
        Public Property Paste As Boolean
            Get
                Return _Paste
            End Get
            Set(value As Boolean)
                If _Paste = value Then
                    Return
                End If
                _Paste = value
            End Set
        End Property
        Private _Paste As Boolean

        ''' <summary>
        ''' Vault definition of the property that both values belong to.
        ''' </summary>
        Public Property PropertyDefinition As Autodesk.Connectivity.WebServices.PropDef
            Get
                Return _PropertyDefinition
            End Get
            Set(value As Autodesk.Connectivity.WebServices.PropDef)
                If Object.Equals(_PropertyDefinition, value) Then
                    Return
                End If
                _PropertyDefinition = value
            End Set
        End Property
        Private _PropertyDefinition As Autodesk.Connectivity.WebServices.PropDef

#End Region

#Region "Constructors"

        ''' <summary>
        ''' datacardPropertyCopy must not be Nothing, because its members are read straight away.
        ''' </summary>
        Public Sub New(datacardPropertyCopy As DataCardPropertyCopy, currentValue As Object)

            Me.PropertyDefinition = datacardPropertyCopy.PropertyDefinition
            Me.CurrentValue = currentValue
            Me.NewValue = datacardPropertyCopy.Value
            ' Must run after both values are assigned, since it reads them back through the
            ' properties. The late-bound comparison pre-ticks only changed properties: current "A"
            ' and new "B" give Paste True, while equal values leave it False.
            Me.Paste = Me.CurrentValue <> Me.NewValue

        End Sub

#End Region

    End Class

End Namespace
