' Combines a forward entity tree, a where-used (reverse) tree and a property grid. Load clears all
' three and fills only the forward tree. Selecting a node there raises PropertyChanged, which this
' control uses to load the grid and, when the where-used pane is visible, to rebuild the reverse
' tree from the selected file or item. Selecting in the reverse tree only refreshes the grid. The
' visibility flags on this control's view model decide which panes are refreshed.
Imports System.Windows.Controls
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities

Namespace Views.Controls
    ''' <summary>
    ''' Interaction logic for EntityRelationsControl.xaml
    ''' </summary>
    Partial Public Class EntityRelationsControl
        Inherits UserControl

        Public Property ViewModel As ViewModels.EntityRelationsControlViewModel
#Region "Service"
        Private Property VaultService As Services.VaultService = Services.VaultService.Instance
#End Region 'Services () 

#Region "Construction"
        Public Sub New()
            InitializeComponent()

            ViewModel = New ViewModels.EntityRelationsControlViewModel
            DataContext = ViewModel

            ' This control's view model and the child tree now refer to the same view model
            ' instance.
            ViewModel.EntityTreeviewViewModel = EntityTreeView.ViewModel
            ' Subscribed once here. Every property change of the forward tree runs through
            ' EntityTreeViewPropertyChanged, which reacts only to SelectedEntity.
            AddHandler Me.EntityTreeView.ViewModel.PropertyChanged, AddressOf EntityTreeViewPropertyChanged
        End Sub


#End Region 'Construction () 

        Public Sub Load(parentEntity As IEntity)

            ' The reverse tree and the grid are emptied so nothing from the previous entity stays
            ' on screen. The reverse tree is refilled only on the next selection in the forward
            ' tree.
            EntityTreeViewReverse.ViewModel.Entities.Clear()
            PropertyDataGrid.ViewModel.SystemProperties.Clear()
            PropertyDataGrid.ViewModel.UserDefinedProperties.Clear()
            PropertyDataGrid.ViewModel.Thumbnail = Nothing

            EntityTreeView.ViewModel.Entities.Clear()
            Me.EntityTreeView.ViewModel.Load(parentEntity)

        End Sub

        Private Sub EntityTreeViewPropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
            ' The cast relies on the sender being the forward tree's view model, the only source
            ' this handler is attached to.
            Dim vm As ViewModels.EntityTreeViewViewModel = CType(sender, ViewModels.EntityTreeViewViewModel)

            ' Changes raised while nothing is selected are ignored, so clearing the selection
            ' leaves the grid and reverse tree as they were.
            If Not vm.SelectedEntity Is Nothing Then
                Select Case e.PropertyName
                    Case "SelectedEntity"
                        ' Properties load only while the properties pane is shown; otherwise the
                        ' grid keeps its last content, or stays empty after Load.
                        If ViewModel.PropertiesVisible = True Then
                            PropertyDataGrid.ViewModel.LoadProperties(vm.SelectedEntity.Entity)
                        End If
                        If ViewModel.WhereUsedVisible = True Then
                            EntityTreeViewReverse.ViewModel.Entities.Clear()
                            ' Removing before adding keeps a single subscription, so repeated
                            ' selections do not make the reverse handler run several times per
                            ' change.
                            RemoveHandler EntityTreeViewReverse.ViewModel.PropertyChanged, AddressOf EntityTreeViewReversedPropertyChanged
                            AddHandler EntityTreeViewReverse.ViewModel.PropertyChanged, AddressOf EntityTreeViewReversedPropertyChanged

                            ' Only the FILE and ITEM entity classes get a where-used tree; for any
                            ' other class the reverse tree stays empty after the Clear above.
                            ' Files are wrapped in Models.File and items in Models.Entity, and
                            ' each is marked Reverse and expanded before loading.
                            If vm.SelectedEntity.Entity.EntityClass.ServerId = "FILE" Then
                                Dim fileEntity As New Models.File(vm.SelectedEntity.Entity)
                                fileEntity.Reverse = True
                                fileEntity.IsExpanded = True
                                EntityTreeViewReverse.ViewModel.Load(fileEntity)

                            ElseIf vm.SelectedEntity.Entity.EntityClass.ServerId = "ITEM" Then
                                Dim itemEntity As New Models.Entity(vm.SelectedEntity.Entity)
                                itemEntity.Reverse = True
                                itemEntity.IsExpanded = True
                                EntityTreeViewReverse.ViewModel.Load(itemEntity)
                            End If
                        End If

                End Select
            End If
        End Sub

        ''' <summary>
        ''' Handles selection in the where-used tree. It only refreshes the property grid and never
        ''' rebuilds either tree.
        ''' </summary>
        Private Sub EntityTreeViewReversedPropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
            Dim vm As ViewModels.EntityTreeViewViewModel = CType(sender, ViewModels.EntityTreeViewViewModel)

            If Not vm.SelectedEntity Is Nothing Then
                Select Case e.PropertyName
                    Case "SelectedEntity"
                        If ViewModel.PropertiesVisible = True Then
                            PropertyDataGrid.ViewModel.LoadProperties(vm.SelectedEntity.Entity)
                        End If
                End Select
            End If
        End Sub
    End Class
End Namespace
