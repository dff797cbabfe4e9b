' Lazily builds and hosts a file-oriented vault browser for a uses-filter tab, configured from a
' UsesFilterFile. On first read, VaultBrowser creates the column list, attaches the
' attachment-state property provider, and adds one hot-cell handler per attachment type. It then
' places the control in the base class's WindowsFormsHost and wires double-click and
' content-change handlers. It also subscribes to vault connection changes so that the browser's
' view state is saved on logout.
Namespace ViewModels
Partial Public Class UsesFilterTabFileViewModel
    Inherits UsesFilterTabBaseViewModel
    ''' <summary>
    ''' Keeps a reference typed as UsesFilterFile so that VaultBrowser can read the file-specific
    ''' settings.
    ''' </summary>
    Public Sub New(mainControl As System.Windows.Controls.Control, configuration As Models.UsesFilterFile)
        MyBase.New(mainControl, configuration)

        Me.Configuration = configuration
    End Sub
#Region "Properties"
    Public Property Configuration As Models.UsesFilterFile
    Private Property _propertyContentProviderAttachmentState As Models.PropertyExtensionProviderAttachmentStateBase

    Public Overrides ReadOnly Property PropertyContentProviderAttachmentState As Models.PropertyExtensionProviderAttachmentStateBase
        Get
            ' Created once and then reused, so the provider added to the browser configuration is
            ' the same instance that later reads return.
            If _propertyContentProviderAttachmentState Is Nothing Then _propertyContentProviderAttachmentState = New Models.PropertyExtensionProviderAttachmentStateFile
            Return _propertyContentProviderAttachmentState
        End Get
    End Property


    Private Property _vaultBrowser As Views.Controls.VaultBrowserControl

    Public Overrides Property VaultBrowser As Views.Controls.VaultBrowserControl
        Get
            ' The whole setup runs only while the field is Nothing; assigning Nothing through the
            ' setter causes a rebuild, with fresh subscriptions, on the next read.
            If _vaultBrowser Is Nothing Then
                'Create Attribute cols
                Dim attribs = {
                        New KeyValuePair(Of String, Boolean)("EntityIcon", False),
                        New KeyValuePair(Of String, Boolean)("Name", False),
                        New KeyValuePair(Of String, Boolean)("State", False),
                        New KeyValuePair(Of String, Boolean)("Revision", False),
                        New KeyValuePair(Of String, Boolean)("CheckInDate", False),
                        New KeyValuePair(Of String, Boolean)("CategoryGlyph", False),
                        New KeyValuePair(Of String, Boolean)("Name", True)
                    }.ToList

                ' The configuration is keyed by VaultBrowserSaveKey, and its menu containers are
                ' taken from the tab's Configuration.
                Dim config As New Models.Controls.VaultBrowser.VaultBrowserConfiguration(VaultBrowserSaveKey, attribs) With {
                    .CopyEntityName = True,
                    .MultiSelect = True,
                    .AttachmentCollectorMenuContainers = Configuration.AttachmentCollectorMenuContainers,
                    .JobQueuerMenuContainers = Configuration.JobQueuerMenuContainers
                }

                config.PropertyExtensionProviders.Add(PropertyContentProviderAttachmentState)

                ' Adds one handler per attachment type, keyed by the type's ToString. Each handler
                ' gets its own state handler built with the two validation flags.
                For Each attachmentType In Enums.Iterators.AttachmentTypes
                    config.HotCellHandlers.Add(New Models.HotCellHandler(attachmentType.ToString, New Models.HotCellHandlerAttachmentStateFile(Configuration.ValidateAttachmentState, Configuration.ValidateAttachmentRevision)))
                Next

                _vaultBrowser = New Views.Controls.VaultBrowserControl(config)

                _vaultBrowser.OptionsBehavior.View = Autodesk.DataManagement.Client.Framework.Vault.Forms.Controls.VaultBrowserControl.BehaviorOptions.ViewStyle.Table
                _vaultBrowser.Dock = System.Windows.Forms.DockStyle.Fill

                AddHandler _vaultBrowser.EntityDoubleClick, AddressOf EntityDoubleClick

                ' The lambda captures only a weak reference, so this subscription does not by
                ' itself keep the view model reachable; once it is collected, TryGetTarget fails
                ' and nothing happens.
                Dim weakSelf As New System.WeakReference(Of UsesFilterTabFileViewModel)(Me)
                AddHandler Services.VaultService.OnVaultConnetionChanged, Sub(sender As Object, e As Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections.ConnectionEventArgs, connectionState As Enums.VaultConnectionChange)
                                                                              Dim self As UsesFilterTabFileViewModel = Nothing
                                                                              ' Saves the view state only on logout, and only if
                                                                              ' the view model and its browser still exist.
                                                                              If connectionState = Enums.VaultConnectionChange.LogOut AndAlso weakSelf.TryGetTarget(self) AndAlso self._vaultBrowser IsNot Nothing Then self._vaultBrowser.SaveViewState()
                                                                          End Sub


                ' Hosts the WinForms control in the WPF host; the Fill dock set above sizes it to
                ' the host.
                VaultBrowserWindowsFormsHost.Child = _vaultBrowser

                AddHandler _vaultBrowser.ContentChanged, AddressOf ContentChanged
            End If

            Return _vaultBrowser
        End Get
        Set(value As Views.Controls.VaultBrowserControl)
            _vaultBrowser = value
        End Set
    End Property


#End Region 'Properties

#Region "Commands"

#End Region 'Commands

End Class
End Namespace
