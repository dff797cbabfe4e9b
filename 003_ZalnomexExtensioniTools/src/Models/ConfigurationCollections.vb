Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Models

Namespace Models
    ''' <summary>
    ''' The configuration sections keep their polymorphic lists as ObservableCollection(Of Object).
    ''' Json.NET fills such a list with untyped JSON items, so every read turns them into the
    ''' typed configurations first (by their "Name"), the way WorkFolderConfiguration does.
    ''' </summary>
    Friend Module ConfigurationCollections

        ''' <summary>
        ''' Never returns Nothing. A list that holds no untyped item is returned as it is; otherwise
        ''' a converted copy is returned.
        ''' </summary>
        Friend Function ToConfigurations(items As ObservableCollection(Of Object)) As ObservableCollection(Of Object)
            If items Is Nothing Then Return New ObservableCollection(Of Object)
            If items.All(Function(x) x Is Nothing OrElse TypeOf x Is ConfigurationBase) Then Return items
            Return Zalnomex.Common.Vault.Services.ConfigurationService.ToCommonConfigurations(items)
        End Function

    End Module
End Namespace
