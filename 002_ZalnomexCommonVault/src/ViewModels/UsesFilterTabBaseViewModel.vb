' Supplies shared behaviour for a tab that shows Vault entities in a browser control hosted in WPF
' through a WindowsFormsHost. Derived classes provide VaultBrowser and the attachment-state
' provider. This base builds the host, writes a status line from browser content and acquires
' files on double-click. It loads entities by first resolving attachment relations with the
' Configuration's validation flags, then giving the same entities to the browser.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Forms.Integration
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Currency
Imports Zalnomex.Common.Extensions
Imports Zalnomex.Common.ExtensionMethods
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Views.Controls
Namespace ViewModels
    Public MustInherit Class UsesFilterTabBaseViewModel
        Implements System.ComponentModel.INotifyPropertyChanged

        Public MustOverride ReadOnly Property PropertyContentProviderAttachmentState As PropertyExtensionProviderAttachmentStateBase
        Public MustOverride Property VaultBrowser As VaultBrowserControl


        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property Configuration As UsesFilterBase

        Public Property VaultBrowserWindowsFormsHost As WindowsFormsHost

        Public Property Status As String

        Public Property MainControl As Control

        Public ReadOnly Property VaultBrowserSaveKey As String
            Get
                ' The key is the configuration Id as text, so Configuration must be set before
                ' this is read, and tabs with equal Ids share one key.
                Return $"{Configuration.Id}"
            End Get
        End Property

        Public Sub ContentChanged(sender As VaultBrowserControl)
            ' When SelectedContent is Nothing both counts read 0; otherwise, for example, 12 items
            ' with 3 selected gives "12 Object(s) (3 selected)".
            Status = $"{If(sender.NavigationModel.SelectedContent Is Nothing, "0", sender.NavigationModel.Content.Count())} Object(s) ({If(sender.NavigationModel.SelectedContent Is Nothing, "0", sender.NavigationModel.SelectedContent.Count())} selected)"
        End Sub

        Public Sub New(mainControl As Control, configuration As UsesFilterBase)
            ' The host stretches in both directions to fill its container; the browser it holds is
            ' supplied by the derived class through VaultBrowser.
            Me.VaultBrowserWindowsFormsHost = New WindowsFormsHost() With {
                .HorizontalAlignment = HorizontalAlignment.Stretch,
                .VerticalAlignment = VerticalAlignment.Stretch
            }
            Me.Configuration = configuration
            Me.MainControl = mainControl
        End Sub

        Public Sub EntityDoubleClick(sender As Object, args As EntityEventArgs)
            ' Only FILE entities that are FileIteration instances are acquired; other entity
            ' classes and other FILE entity types are ignored.
            Select Case args.Entity.EntityClass.Id
                Case "FILE"
                    If TypeOf args.Entity Is FileIteration Then
                        VaultService.Instance.AcquireEntitiesInteractive(args.Entity, Nothing, String.Empty)
                    End If
            End Select

        End Sub
        Public Overridable Sub LoadEntities(selectedEntities As IEnumerable(Of IEntity))
            ' The same selectedEntities sequence goes to both calls, attachment relations first,
            ' so the browser receives entities only after their attachment state has been loaded.
            PropertyContentProviderAttachmentState.LoadAttachmentRelations(selectedEntities, Configuration.ValidateAttachmentState, Configuration.ValidateAttachmentRevision)

            VaultBrowser.LoadEntities(selectedEntities)
        End Sub


    End Class

End Namespace
