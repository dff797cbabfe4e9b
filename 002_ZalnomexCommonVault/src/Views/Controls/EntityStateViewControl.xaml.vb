' Sets up an entity-state display: the constructor creates an EntityStateViewControlViewModel and
' makes it the DataContext, and the caller then calls Initilize to give the view model its entity.
#Region "Usings"

Imports System.Windows
Imports System.Windows.Controls
Imports Autodesk.Connectivity.Explorer.Extensibility
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Vault.Logic.Vault
Imports Zalnomex.Common.Vault.ViewModels

#End Region

Namespace Views.Controls
Public Class EntityStateViewControl
    Public Sub New()
        InitializeComponent()
        ViewModel = New EntityStateViewControlViewModel
        DataContext = ViewModel
        
    End Sub

    ''' <summary>
    ''' Call only after construction, since ViewModel is assigned in New; this control is passed
    ''' along with the entity.
    ''' </summary>
    Public Sub Initilize(entity As IEntity)
        ViewModel.Initialize(entity,Me)
    End Sub

#Region "Properties"

    Public Property ViewModel As EntityStateViewControlViewModel

#End Region

End Class
End Namespace
