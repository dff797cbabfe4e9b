' Edits the icon of the one DataCardColumnGroupBox held in Configuration, which is set through the
' constructor or the property. One command replaces the icon with whatever
' ImageService.BrowseForIcon returns when given the current icon, and the other sets it to
' Nothing. Both commands do nothing while Configuration is Nothing.
Imports System.ComponentModel
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Utils
Imports Zalnomex.Extension.iTools.Models

Namespace ViewModels
    Public Class DataCardColumnGroupBoxConfigurationControlViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property Configuration As DataCardColumnGroupBox

        ''' <summary>
        ''' Leaves Configuration as Nothing, so both icon commands do nothing until it is assigned.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(model As DataCardColumnGroupBox)
            Configuration = model
        End Sub

        Private _browseForDataCardColumnIconCommand As RelayCommand
        Public ReadOnly Property BrowseForDataCardColumnIconCommand As RelayCommand
            Get
                Return If(_browseForDataCardColumnIconCommand,
                          ProcessService.AssignCommand(_browseForDataCardColumnIconCommand, New RelayCommand(AddressOf BrowseForDataCardColumnIcon)))
            End Get
        End Property

        Private Sub BrowseForDataCardColumnIcon()
            ' The current icon is handed to the browser, and its return value overwrites
            ' Configuration.Icon.
            If Configuration IsNot Nothing Then Configuration.Icon = ImageService.BrowseForIcon(Configuration.Icon)
        End Sub

        Private _removeDataCardColumnIconCommand As RelayCommand
        Public ReadOnly Property RemoveDataCardColumnIconCommand As RelayCommand
            Get
                Return If(_removeDataCardColumnIconCommand,
                          ProcessService.AssignCommand(_removeDataCardColumnIconCommand, New RelayCommand(AddressOf RemoveDataCardColumnIcon)))
            End Get
        End Property

        Private Sub RemoveDataCardColumnIcon()
            If Configuration IsNot Nothing Then Configuration.Icon = Nothing
        End Sub
    End Class
End Namespace
