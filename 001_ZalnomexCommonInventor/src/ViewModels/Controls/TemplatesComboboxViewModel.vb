Imports System.ComponentModel
Imports Autodesk.Connectivity.WebServices
Imports Zalnomex.Common.Inventor.Models
Imports Zalnomex.Common.Inventor.Services
Imports Zalnomex.Common.Inventor.Views.Controls
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Classes
Imports Zalnomex.Common.Vault.Models
Imports FileIteration = Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities.FileIteration

Namespace ViewModels.Controls
    ''' <summary>
    ''' Declared MustInherit, so only derived classes can be instantiated, and each inherits Files
    ''' along with the ViewModelBase behaviour.
    ''' </summary>
    Public MustInherit Class TemplatesComboboxViewModel
        Inherits ViewModelBase

        ''' <summary>
        ''' A class-level Dim is Private, so only this class's own code can assign it; it holds
        ''' Nothing until assigned.
        ''' </summary>
        Dim _files As IEnumerable(Of ITemplate)

#Region "Properties"

#Region "Public Properties"
        ''' <summary>
        ''' Callers cannot set this; the getter returns the stored sequence itself, not a copy,
        ''' including Nothing before any assignment.
        ''' </summary>
        Public ReadOnly Property Files As IEnumerable(Of ITemplate)
            Get
                Return _files
            End Get
        End Property
#End Region

#End Region
    End Class
End Namespace
