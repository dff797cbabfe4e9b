Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Models

Namespace Models
    ''' <summary>
    ''' The extension section of a profile: the settings of the loaded extension assemblies.
    ''' </summary>
    Public Class iToolsExtensionConfiguration
        Inherits ConfigurationBase

        Private _extensions As ObservableCollection(Of Object)
        ''' <summary>
        ''' Settings of several kinds (iToolsExtensionBase subclasses).
        ''' </summary>
        Public Property Extensions As ObservableCollection(Of Object)
            Get
                _extensions = ToConfigurations(_extensions)
                Return _extensions
            End Get
            Set(value As ObservableCollection(Of Object))
                _extensions = value
            End Set
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

    End Class
End Namespace
