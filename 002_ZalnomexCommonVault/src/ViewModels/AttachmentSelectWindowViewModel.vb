Imports System.ComponentModel
Imports System.Windows.Forms.Integration
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Forms.Currency
Imports Autodesk.DataManagement.Client.Framework.Vault.Results
Imports Zalnomex.Common.Enums
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Models.Controls.VaultBrowser
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Views.Controls
Imports Zalnomex.Common.Vault.Views.Windows

Namespace ViewModels
	Public Class AttachmentSelectWindowViewModel
		Implements INotifyPropertyChanged
		
		#Region "Observable properties"
		
		''' <summary>
		'''   Reference to the Main Window
		''' </summary>
        Public Property MainWindow As AttachmentSelectWindow

		''' <summary>
		'''   whether you can press the OK button
		''' </summary>
		Public Property OkCommandEnabled As Boolean = False

		''' <summary>
		'''   WinForms control that can be embedded into WPF window (anf it's GUI component)
		''' </summary>
		Public Property VaultBrowserWindowsFormsHost As New WindowsFormsHost With
		{
			.HorizontalAlignment = System.Windows.HorizontalAlignment.Stretch,
			.VerticalAlignment = System.Windows.VerticalAlignment.Stretch
		}
		
		''' <summary>
		''' Only OkClick sets OK, so any other way of closing reports Cancel.
		''' </summary>
		Public Property DialogResult As DialogResult = DialogResult.Cancel

		''' <summary>
		'''   Entity selected in the Vault browser
		''' </summary>
		Public Property SelectedEntity As IEntity

		''' <summary>
		'''   Vault browser control
		''' </summary>
		Private Property _vaultBrowser As VaultBrowserControl

		''' <summary>
		'''   Vault browser control (construct only once)
		''' </summary>
		Public ReadOnly Property VaultBrowser As VaultBrowserControl
			Get
				' Built on first access only, so the handlers below are attached once and the host
				' gets a single child; later reads return the same instance.
				If _vaultBrowser IsNot Nothing Then Return _vaultBrowser

				#Region "vault browser control setup"

				' Note: in order to initialize style and the configuration of the underlying explorer control
				'       define an initial column set, which will stay fixed when the style is changed.
				'       Note that the column set must include the initial sort column.

				Dim settings As New List(Of KeyValuePair(Of String, Boolean)) From
				{
					New KeyValuePair(Of String, Boolean)("EntityIcon", False),
					New KeyValuePair(Of String, Boolean)("Name", False),
					New KeyValuePair(Of String, Boolean)("State", False),
					New KeyValuePair(Of String, Boolean)("Revision", False),
					New KeyValuePair(Of String, Boolean)("CheckInDate", False),
					New KeyValuePair(Of String, Boolean)("CategoryGlyph", False),
					New KeyValuePair(Of String, Boolean)("Name", True)
				}

                ' Single selection matches OkClick, which keeps only the first selected entity.
                Dim configuration = New VaultBrowserConfiguration("Fenlatra.AttachmentSelectWindow", settings) With {
					.MultiSelect = False
				}

				_vaultBrowser = New VaultBrowserControl(configuration)

				AddHandler _vaultBrowser.EntityDoubleClick,
					Sub(sender As Object, args As EntityEventArgs)
						' Closing here leaves DialogResult at Cancel and SelectedEntity unset, so
						' the caller treats a double-click as no selection.
						MainWindow.Close()

						Dim entity As IEntity = args.Entity

						Dim ofr = VaultService.Instance.DownloadFilesToTempProgress(entity.ToSingleArray(), True, Nothing)

						' Opens the first downloaded file through the shell with its associated
						' application.
						System.Diagnostics.Process.Start(ofr.FileResults.First().LocalPath.FullPath)
					End Sub

				_vaultBrowser.OptionsBehavior.View = Autodesk.DataManagement.Client.Framework.Vault.Forms.Controls.VaultBrowserControl.BehaviorOptions.ViewStyle.Full
				_vaultBrowser.Dock = System.Windows.Forms.DockStyle.Fill

				VaultBrowserWindowsFormsHost.Child = _vaultBrowser

				AddHandler _vaultBrowser.ContentChanged,
					Sub()
						ContentChanged()
					End Sub

				#End Region

				Return _vaultBrowser
			End Get
		End Property

		#End Region
		
		#Region "Method()s"

        Sub ContentChanged()
            ' OK stays disabled while nothing is selected, which keeps First() in OkClick from
            ' running on an empty selection.
            OkCommandEnabled = Not VaultBrowser.NavigationModel.SelectedContent.IsNullOrEmpty()
        End Sub

		#End Region
		
		''' <summary>
		''' The window must not be Nothing; both OK and double-click close it.
		''' </summary>
		Public Sub New(mainWindow As AttachmentSelectWindow)
			Me.MainWindow = mainWindow
		End Sub
		
		#Region "ICommand()s"
		Private _okCommand As RelayCommand
		''' <summary>
		'''   Close the window with approval of user selection.
		''' </summary>
		Public ReadOnly Property OkCommand As RelayCommand
			Get
				Return If(_okCommand, ProcessService.AssignCommand(_okCommand, New RelayCommand(AddressOf OkClick)))
			End Get
		End Property
        Private Sub OkClick(x As Object)
            ' Result and selection are set before Close so they are already in place once the
            ' window has closed.
            DialogResult = DialogResult.OK
            SelectedEntity = VaultBrowser.NavigationModel.SelectedContent.First()


            MainWindow.Close()
        End Sub
		#End Region
		
		#Region "Event()s"

        ''' <summary>
        ''' PropertyChanged.Fody raises this from property setters such as OkCommandEnabled.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

		#End Region
	End Class
End Namespace
