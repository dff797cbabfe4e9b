Imports System.ComponentModel
Imports System.Windows.Controls
Imports Zalnomex.Extension.iTools.Views.Controls
Imports Zalnomex.Extension.iTools.Views.Windows

Namespace ViewModels
    ''' <summary>
    ''' The configuration window holds the configuration editor; all editing and saving is done by
    ''' the editor (iToolsConfigurationControlViewModel).
    ''' </summary>
    Public Class iToolsConfigurationWindowViewModel
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property MainWindow As iToolsConfigurationWindow

        Public Property ConfigurationControl As iToolsConfigurationControl

        ''' <summary>
        ''' The editor is put into the window's layout grid.
        ''' </summary>
        Public Sub New(mainWindow As iToolsConfigurationWindow)
            Me.MainWindow = mainWindow
            ConfigurationControl = New iToolsConfigurationControl
            CType(Me.MainWindow.Content, Grid).Children.Add(ConfigurationControl)
        End Sub

    End Class
End Namespace
