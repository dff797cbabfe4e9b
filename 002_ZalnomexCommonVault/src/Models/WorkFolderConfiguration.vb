' Holds a work folder's synchronization entries as an observable collection of objects, normalized
' through ConfigurationService.ToCommonConfigurations. The setter converts any non-null value, and
' the getter converts again when the stored items are not SynchronizationBase instances.
Namespace Models
    Public Class WorkFolderConfiguration

        Public Property Synchronizations As System.Collections.ObjectModel.ObservableCollection(Of Object)
            Get
                ' Reading never yields Nothing; an empty collection is created on demand.
                If _synchronizations Is Nothing Then _synchronizations = New System.Collections.ObjectModel.ObservableCollection(Of Object)()

                ' Only the first item is inspected; if it already derives from
                ' SynchronizationBase, the whole collection is assumed converted.
                If _synchronizations.Any AndAlso Not (TypeOf _synchronizations.First() Is Vault.Models.SynchronizationBase) Then
                    _synchronizations = Zalnomex.Common.Vault.Services.ConfigurationService.ToCommonConfigurations(_synchronizations)
                End If

                Return _synchronizations
            End Get
            Set(value As System.Collections.ObjectModel.ObservableCollection(Of Object))
                _synchronizations = value

                If _synchronizations IsNot Nothing Then _synchronizations = Zalnomex.Common.Vault.Services.ConfigurationService.ToCommonConfigurations(_synchronizations)
            End Set
        End Property
        Private Property _synchronizations As System.Collections.ObjectModel.ObservableCollection(Of Object)
    End Class
End Namespace
