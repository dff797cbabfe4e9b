Namespace Views.Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class ListBinderConfigurationControl
    Inherits Global.System.Windows.Controls.UserControl
    Implements Global.System.Windows.Markup.IComponentConnector
    
    '''<summary>
    '''SaveAndCloseButton Name Field
    '''</summary>
    Public WithEvents SaveAndCloseButton As Global.System.Windows.Controls.Button
    
    '''<summary>
    '''SourceEntityClassCombobox Name Field
    '''</summary>
    Friend WithEvents SourceEntityClassCombobox As Global.Zalnomex.Common.Vault.Views.Controls.EntityClassCombobox
    
    '''<summary>
    '''SourcePropertyDefintionCombobox Name Field
    '''</summary>
    Friend WithEvents SourcePropertyDefintionCombobox As Global.Zalnomex.Common.Vault.Views.Controls.PropertyDefintionCombobox
    
    '''<summary>
    '''TargetEntityClassCombobox Name Field
    '''</summary>
    Friend WithEvents TargetEntityClassCombobox As Global.Zalnomex.Common.Vault.Views.Controls.EntityClassCombobox
    
    '''<summary>
    '''TargetPropertyDefintionCombobox Name Field
    '''</summary>
    Friend WithEvents TargetPropertyDefintionCombobox As Global.Zalnomex.Common.Vault.Views.Controls.PropertyDefintionCombobox
    
    '''<summary>
    '''SourcePropertyValuesListView Name Field
    '''</summary>
    Friend WithEvents SourcePropertyValuesListView As Global.System.Windows.Controls.ListView
    
    '''<summary>
    '''TargetPropertyValuesListView Name Field
    '''</summary>
    Friend WithEvents TargetPropertyValuesListView As Global.System.Windows.Controls.ListView
    
    Private _contentLoaded As Boolean
    
    '''<summary>
    '''InitializeComponent
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Public Sub InitializeComponent() Implements Global.System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As Global.System.Uri = New Global.System.Uri("/Zalnomex.Common.Vault;component/views/controls/listbinderconfigurationcontrol.xam"& _ 
                "l", Global.System.UriKind.Relative)
        Global.System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes"),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Global.System.Object) Implements Global.System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.SaveAndCloseButton = CType(target,Global.System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 2) Then
            Me.SourceEntityClassCombobox = CType(target,Global.Zalnomex.Common.Vault.Views.Controls.EntityClassCombobox)
            Return
        End If
        If (connectionId = 3) Then
            Me.SourcePropertyDefintionCombobox = CType(target,Global.Zalnomex.Common.Vault.Views.Controls.PropertyDefintionCombobox)
            Return
        End If
        If (connectionId = 4) Then
            Me.TargetEntityClassCombobox = CType(target,Global.Zalnomex.Common.Vault.Views.Controls.EntityClassCombobox)
            Return
        End If
        If (connectionId = 5) Then
            Me.TargetPropertyDefintionCombobox = CType(target,Global.Zalnomex.Common.Vault.Views.Controls.PropertyDefintionCombobox)
            Return
        End If
        If (connectionId = 6) Then
            Me.SourcePropertyValuesListView = CType(target,Global.System.Windows.Controls.ListView)
            Return
        End If
        If (connectionId = 7) Then
            Me.TargetPropertyValuesListView = CType(target,Global.System.Windows.Controls.ListView)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
End Namespace
