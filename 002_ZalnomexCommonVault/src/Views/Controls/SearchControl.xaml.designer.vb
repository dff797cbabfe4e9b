Namespace Views.Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class SearchControl
    Inherits Global.System.Windows.Controls.UserControl
    Implements Global.System.Windows.Markup.IComponentConnector, Global.System.Windows.Markup.IStyleConnector
    
    '''<summary>
    '''MainGridToolbarRow Name Field
    '''</summary>
    Public WithEvents MainGridToolbarRow As Global.System.Windows.Controls.RowDefinition
    
    '''<summary>
    '''MainTabControl Name Field
    '''</summary>
    Public WithEvents MainTabControl As Global.System.Windows.Controls.TabControl
    
    '''<summary>
    '''BasicTabItem Name Field
    '''</summary>
    Public WithEvents BasicTabItem As Global.System.Windows.Controls.TabItem
    
    '''<summary>
    '''BasicSearchTextBox Name Field
    '''</summary>
    Friend WithEvents BasicSearchTextBox As Global.System.Windows.Controls.TextBox
    
    '''<summary>
    '''SearchConditionsListView Name Field
    '''</summary>
    Friend WithEvents SearchConditionsListView As Global.System.Windows.Controls.ListView
    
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
        Dim resourceLocater As Global.System.Uri = New Global.System.Uri("/Zalnomex.Common.Vault;component/views/controls/searchcontrol.xaml", Global.System.UriKind.Relative)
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
            Me.MainGridToolbarRow = CType(target,Global.System.Windows.Controls.RowDefinition)
            Return
        End If
        If (connectionId = 2) Then
            Me.MainTabControl = CType(target,Global.System.Windows.Controls.TabControl)
            
            AddHandler Me.MainTabControl.SelectionChanged, New Global.System.Windows.Controls.SelectionChangedEventHandler(AddressOf Me.TabControl_SelectionChanged)
            Return
        End If
        If (connectionId = 3) Then
            Me.BasicTabItem = CType(target,Global.System.Windows.Controls.TabItem)
            Return
        End If
        If (connectionId = 4) Then
            Me.BasicSearchTextBox = CType(target,Global.System.Windows.Controls.TextBox)
            
            AddHandler Me.BasicSearchTextBox.KeyDown, New Global.System.Windows.Input.KeyEventHandler(AddressOf Me.BasicSearchTextBox_KeyDown)
            
            AddHandler Me.BasicSearchTextBox.TextChanged, New Global.System.Windows.Controls.TextChangedEventHandler(AddressOf Me.BasicSearchTextTextBox_TextChanged)
            Return
        End If
        If (connectionId = 6) Then
            Me.SearchConditionsListView = CType(target,Global.System.Windows.Controls.ListView)
            Return
        End If
        Me._contentLoaded = true
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes"),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"),  _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")>  _
    Public Sub System_Windows_Markup_IStyleConnector_Connect(ByVal connectionId As Integer, ByVal target As Global.System.Object) Implements Global.System.Windows.Markup.IStyleConnector.Connect
        If (connectionId = 5) Then
            
            AddHandler CType(target,Global.System.Windows.Controls.TextBox).KeyDown, New Global.System.Windows.Input.KeyEventHandler(AddressOf Me.SearchVaultPropertyTextBox_KeyDown)
        End If
    End Sub
End Class
End Namespace
