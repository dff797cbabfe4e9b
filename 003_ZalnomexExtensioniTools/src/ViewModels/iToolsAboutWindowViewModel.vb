' Backs an about window with a build label and two commands. The label comes from the file version
' of the running assembly. One command shows license information and the other hands its command
' parameter to Process.Start. Each command is built on first read of its property.
Imports System.ComponentModel
Imports Cadcraft.CLS.Protect
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils

Namespace ViewModels

	Public Class iToolsAboutWindowViewModel
		Implements INotifyPropertyChanged

#Region "Notify Property Changed"

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region

#Region "Properties"

		Public ReadOnly Property Version As String
			Get
				' The version is read from the assembly file on disc each time the property is
				' read; nothing is cached.
				Dim versionString = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileVersion
				Return $"Build: {versionString}"
			End Get
		End Property

#End Region

#Region "Commands"

#Region "LicenseInformation"

		Private _licenseInformationCommand As RelayCommand
		Public ReadOnly Property LicenseInformationCommand() As RelayCommand
			Get
				' The If operator returns the stored command when the field is not Nothing, and
				' only otherwise builds a new RelayCommand.
				Return If(_licenseInformationCommand, ProcessService.AssignCommand(_licenseInformationCommand, New RelayCommand(Sub(x) LicenseInformation())))
			End Get
		End Property

		Private Sub LicenseInformation()
			ShowLicenseInfo()
		End Sub

#End Region

#Region "NavigateHyperlink"

		Private _navigateHyperlinkCommand As RelayCommand
		Public ReadOnly Property NavigateHyperlinkCommand() As RelayCommand
			Get
				Return If(_navigateHyperlinkCommand, ProcessService.AssignCommand(_navigateHyperlinkCommand, New RelayCommand(AddressOf NavigateHyperlink)))
			End Get
		End Property

		''' <summary>
		''' The parameter goes straight to Process.Start, so the view must pass a target that
		''' Process.Start can open.
		''' </summary>
		Private Sub NavigateHyperlink(x As Object)
			Process.Start(x)
		End Sub

#End Region

#End Region

#Region "Constructors"

		Public Sub New()
		End Sub

#End Region

	End Class

End Namespace
