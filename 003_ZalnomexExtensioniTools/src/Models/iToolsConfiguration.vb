' Holds the extension's settings as one root object: a version string plus thirteen section
' objects, each exposed through a property whose setter calls RaisePropertyChanged only when the
' value actually changes. The constructor passes the name to ConfigurationBase and fills every
' section with a fresh instance, so a newly built configuration has no Nothing sections; only
' Version starts as Nothing. LifeCycleChangeBehaviorConfiguration keeps an untyped action
' collection. It routes that collection through ConfigurationService.ToCommonConfigurations on
' every non-Nothing assignment, and again on read when the first item is not a
' LifeCycleChangeActionBase.
Imports Newtonsoft.Json
Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Vault.Services

Namespace Models
Public Class iToolsConfiguration
    Inherits ConfigurationBase

#Region "Property"
    Private _Version As String
    Public Property Version As String
        Get
            Return _Version
        End Get

        Set
            ' Ordinal comparison is exact, case-sensitive and culture-independent, so setting "v1"
            ' over "V1" counts as a change and raises a notification, while reassigning an
            ' identical string does not; two Nothing values compare equal and are skipped.
            If String.Equals(_Version, Value, StringComparison.Ordinal) Then Return
            _Version = Value
            RaisePropertyChanged(NameOf(Version))
        End Set
    End Property

    Private _JobQueuer As JobQueuerConfiguration
    Public Property JobQueuer As JobQueuerConfiguration
        Get
            Return _JobQueuer
        End Get

        Set
            ' Equals here resolves to Object.Equals, so reassigning the same instance, or one
            ' whose type overrides Equals to report a match, skips the notification; every section
            ' setter below uses this same guard.
            If Equals(_JobQueuer, Value) Then Return
            _JobQueuer = Value
            RaisePropertyChanged(NameOf(JobQueuer))
        End Set
    End Property

    Private _JobProcessor As JobProcessorConfiguration
    Public Property JobProcessor As JobProcessorConfiguration
        Get
            Return _JobProcessor
        End Get

        Set
            If Equals(_JobProcessor, Value) Then Return
            _JobProcessor = Value
            RaisePropertyChanged(NameOf(JobProcessor))
        End Set
    End Property

    Private _UsesFilter As UsesFilterConfiguration
    Public Property UsesFilter As UsesFilterConfiguration
        Get
            Return _UsesFilter
        End Get

        Set
            If Equals(_UsesFilter, Value) Then Return
            _UsesFilter = Value
            RaisePropertyChanged(NameOf(UsesFilter))
        End Set
    End Property

    Private _Attachment As AttachmentConfiguration
    Public Property Attachment As AttachmentConfiguration
        Get
            Return _Attachment
        End Get

        Set
            If Equals(_Attachment, Value) Then Return
            _Attachment = Value
            RaisePropertyChanged(NameOf(Attachment))
        End Set
    End Property

    Private _WorkFolder As WorkFolderConfiguration
    Public Property WorkFolder As WorkFolderConfiguration
        Get
            Return _WorkFolder
        End Get

        Set
            If Equals(_WorkFolder, Value) Then Return
            _WorkFolder = Value
            RaisePropertyChanged(NameOf(WorkFolder))
        End Set
    End Property

    Private _General As iToolsGeneralConfiguration
    Public Property General As iToolsGeneralConfiguration
        Get
            Return _General
        End Get

        Set
            If Equals(_General, Value) Then Return
            _General = Value
            RaisePropertyChanged(NameOf(General))
        End Set
    End Property

    Private _QuickProject As QuickProjectConfiguration
    Public Property QuickProject As QuickProjectConfiguration
        Get
            Return _QuickProject
        End Get

        Set
            If Equals(_QuickProject, Value) Then Return
            _QuickProject = Value
            RaisePropertyChanged(NameOf(QuickProject))
        End Set
    End Property

    Private _QuickNew As QuickNewConfiguration
    Public Property QuickNew As QuickNewConfiguration
        Get
            Return _QuickNew
        End Get

        Set
            If Equals(_QuickNew, Value) Then Return
            _QuickNew = Value
            RaisePropertyChanged(NameOf(QuickNew))
        End Set
    End Property

    Private _QuickProcess As QuickProcessConfiguration
    Public Property QuickProcess As QuickProcessConfiguration
        Get
            Return _QuickProcess
        End Get

        Set
            If Equals(_QuickProcess, Value) Then Return
            _QuickProcess = Value
            RaisePropertyChanged(NameOf(QuickProcess))
        End Set
    End Property

    Private _DataCard As DataCardConfiguration
    Public Property DataCard As DataCardConfiguration
        Get
            Return _DataCard
        End Get

        Set
            If Equals(_DataCard, Value) Then Return
            _DataCard = Value
            RaisePropertyChanged(NameOf(DataCard))
        End Set
    End Property

    Private _LifeCycleChangeBehavior As LifeCycleChangeBehaviorConfiguration
    Public Property LifeCycleChangeBehavior As LifeCycleChangeBehaviorConfiguration
        Get
            Return _LifeCycleChangeBehavior
        End Get

        Set
            If Equals(_LifeCycleChangeBehavior, Value) Then Return
            _LifeCycleChangeBehavior = Value
            RaisePropertyChanged(NameOf(LifeCycleChangeBehavior))
        End Set
    End Property

    Private _Extension As iToolsExtensionConfiguration
    Public Property Extension As iToolsExtensionConfiguration
        Get
            Return _Extension
        End Get

        Set
            If Equals(_Extension, Value) Then Return
            _Extension = Value
            RaisePropertyChanged(NameOf(Extension))
        End Set
    End Property

    Private _CommandsConfiguration As CommandsConfiguration
    Public Property CommandsConfiguration As CommandsConfiguration
        Get
            Return _CommandsConfiguration
        End Get

        Set
            If Equals(_CommandsConfiguration, Value) Then Return
            _CommandsConfiguration = Value
            RaisePropertyChanged(NameOf(CommandsConfiguration))
        End Set
    End Property
#End Region

#Region "Constructure"
    ''' <summary>
    ''' Each section is assigned through its property rather than its backing field, so every
    ''' assignment passes through the setter and calls RaisePropertyChanged while the object is
    ''' still being constructed.
    ''' </summary>
    Public Sub New(name As String)
        MyBase.New(name)
        Me.JobQueuer = New JobQueuerConfiguration()
        Me.JobProcessor = New JobProcessorConfiguration()
        Me.UsesFilter = New UsesFilterConfiguration()
        Me.Attachment = New AttachmentConfiguration()
        Me.WorkFolder = New WorkFolderConfiguration()
        Me.General = New iToolsGeneralConfiguration()
        Me.QuickProject = New QuickProjectConfiguration()
        Me.QuickNew = New QuickNewConfiguration()
        Me.QuickProcess = New QuickProcessConfiguration()
        Me.DataCard = New DataCardConfiguration
        Me.LifeCycleChangeBehavior = New LifeCycleChangeBehaviorConfiguration
        Me.Extension = New iToolsExtensionConfiguration
        Me.CommandsConfiguration = New CommandsConfiguration
    End Sub
#End Region

End Class

''' <summary>
''' Wraps the lifecycle action list; unlike iToolsConfiguration it does not inherit
''' ConfigurationBase and raises no change notification of its own.
''' </summary>
Public Class LifeCycleChangeBehaviorConfiguration

#Region "Property"
    ''' <summary>
    ''' Backing store declared as a private auto-property; it can hold Nothing between an assignment
    ''' of Nothing and the next read.
    ''' </summary>
    Private Property _lifeCycleChangeActions As ObservableCollection(Of Object)
    Public Property LifeCycleChangeActions As ObservableCollection(Of Object)
        Get
            ' Lazy creation means callers reading the property never receive Nothing, even right
            ' after Nothing was assigned.
            If _lifeCycleChangeActions Is Nothing Then
                _lifeCycleChangeActions = New ObservableCollection(Of Object)()
            End If

            ' Only the first element is inspected. A collection whose first item is already a
            ' LifeCycleChangeActionBase is returned unchanged even if later items are other types,
            ' and an empty collection skips the call. The returned result replaces the stored
            ' collection, so later reads skip the call whenever its first item is a
            ' LifeCycleChangeActionBase.
            If _lifeCycleChangeActions IsNot Nothing AndAlso _lifeCycleChangeActions.Any() AndAlso TypeOf _lifeCycleChangeActions.First() IsNot LifeCycleChangeActionBase Then
                _lifeCycleChangeActions = ConfigurationService.ToCommonConfigurations(_lifeCycleChangeActions)
            End If

            Return _lifeCycleChangeActions
        End Get

        Set
            ' Every non-Nothing assignment is converted at once, even when its items are already
            ' LifeCycleChangeActionBase, and the stored value becomes whatever
            ' ToCommonConfigurations returns, which need not be the instance that was assigned.
            _lifeCycleChangeActions = Value

            If _lifeCycleChangeActions IsNot Nothing Then
                _lifeCycleChangeActions = ConfigurationService.ToCommonConfigurations(_lifeCycleChangeActions)
            End If
        End Set
    End Property
#End Region

End Class
End Namespace
