Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Zalnomex.Common.Vault.Views.Controls
Imports Zalnomex.Common.Vault.Services
Imports Zalnomex.Common.Vault.Utils

Namespace ViewModels
    ''' <summary>
    ''' Draws one bordered box per lifecycle state, in lifecycle order. The current state and its
    ''' allowed target states are drawn in distinct brushes.
    ''' </summary>
    Public Class EntityStateViewControlViewModel
        Implements INotifyPropertyChanged

#Region "Implementation of INotifyPropertyChanged"

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region

#Region "Properties"

        Private _BorderBrushActiveState As Brush
        ''' <summary>
        ''' Gets or sets the EntityState border brush.
        ''' </summary>
        ''' <value>
        ''' The brush used to mark an active EntityState border
        ''' </value>
        Public Property BorderBrushActiveState As Brush
            Get
                Return Me._BorderBrushActiveState
            End Get
            Set
                If Equals(Me._BorderBrushActiveState, Value) Then
                    Return
                End If
                Me._BorderBrushActiveState = Value
            End Set
        End Property

        Private _BorderBrushAllowedStates As Brush
        ''' <summary>
        ''' Gets or sets the EntityState border brush.
        ''' </summary>
        ''' <value>
        ''' The brush used to mark an allowed EntityState border
        ''' </value>
        Public Property BorderBrushAllowedStates As Brush
            Get
                Return Me._BorderBrushAllowedStates
            End Get
            Set
                If Equals(Me._BorderBrushAllowedStates, Value) Then
                    Return
                End If
                Me._BorderBrushAllowedStates = Value
            End Set
        End Property

        Private _BorderBrushOtherStates As Brush
        ''' <summary>
        ''' Gets or sets the EntityState border brush.
        ''' </summary>
        ''' <value>
        ''' The brush used to mark all other EntityState borders.
        ''' </value>
        Public Property BorderBrushOtherStates As Brush
            Get
                Return Me._BorderBrushOtherStates
            End Get
            Set
                If Equals(Me._BorderBrushOtherStates, Value) Then
                    Return
                End If
                Me._BorderBrushOtherStates = Value
            End Set
        End Property

        ''' <summary>
        ''' Initializes a new instance of the <see cref="EntityStateViewControlViewModel"/> class.
        ''' </summary>
        Public Sub New()
            ' Initialize reads these brushes only once while building the boxes. Changing a brush
            ' afterwards does not recolour boxes already drawn.
            Me.BorderBrushActiveState = Brushes.Green
            Me.BorderBrushAllowedStates = Brushes.Blue
            Me.BorderBrushOtherStates = Brushes.Gray
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Initializes the specified entity with its state boxes.
        ''' </summary>
        ''' <param name="entity">The entity.</param>
        ''' <param name="mainControl">The main control.</param>
        Public Sub Initialize(entity As IEntity, mainControl As EntityStateViewControl)
            ' Returns early, adding nothing, when the entity has no lifecycle definition or no
            ' state. The definition is looked up by display name, and First throws if no
            ' definition with that name exists.
            Dim vltService As VaultService = VaultService.Instance

            ' Get current life cycle definition
            Dim lifeCycleDefinitionName = vltService.GetPropertyValue(entity, ExtensionMethods.ToPropertyDefinition("LifeCycleDefinition").DispName).Val
            If lifeCycleDefinitionName Is Nothing OrElse String.IsNullOrWhiteSpace(lifeCycleDefinitionName.ToString) Then 
                Return 
            End If

            ' Get current life cycle definition state
            Dim stateName = vltService.GetPropertyValue(entity, ExtensionMethods.ToPropertyDefinition("State").DispName).Val
            If stateName Is Nothing OrElse String.IsNullOrWhiteSpace(stateName.ToString) Then
                Return
            End If

            ' Get allowed state transitions
            Dim allowedStates = vltService.GetAllowedStateTransistions(CStr(stateName), lifeCycleDefinitionName.ToString)

            ' Get LifeCylce Definition object
            Dim lifeCycleDefinition = vltService.LifeCycleDefinitions.First(Function(x) x.DispName = lifeCycleDefinitionName.ToString)

            ' DispOrder sets the left-to-right column order.
            Dim states = lifeCycleDefinition.StateArray.Select (Function (state) state ).OrderBy (Function (x) x.DispOrder).ToArray()

            ' Columns and children are appended to MainGrid and never cleared, so the grid is
            ' expected to be empty. Each state adds one column, for example 4 states give columns
            ' 0 to 3.
            For i As Integer = 0 To states.Count() - 1
                mainControl.MainGrid.ColumnDefinitions.Add( New ColumnDefinition())

                ' A NaN width means auto, so the box fills its column. The height is fixed at 50.
                Dim CurrentColumn = New Border() With {
                    .Height = 50,
                    .Width = Double.NaN, 
                    .BorderThickness = New Thickness(3)}
                ' Gives a 2-pixel gap between neighbouring boxes, with none after the last one.
                ' For example, 4 states give 3 gaps.
                If i <> states.Count() - 1 Then
                    CurrentColumn.Margin = New Thickness(0, 0, 2, 0)
                End If

                ' Cases are tested in order, so the current state keeps the active brush even if
                ' it also appears among the allowed transitions. Matching compares display names.
                Select Case True
                    Case states(i).DispName = stateName.ToString()
                        CurrentColumn.BorderBrush = Me.BorderBrushActiveState
                    Case allowedStates.Any(Function(x) x = states(i).DispName)
                        CurrentColumn.BorderBrush = Me.BorderBrushAllowedStates
                    Case Else
                        CurrentColumn.BorderBrush = Me.BorderBrushOtherStates
                End Select

                ' The border and the text share column i. The text is added later, so it renders
                ' on top of the border.
                Grid.SetColumn(CurrentColumn, i)
                mainControl.MainGrid.Children.Add(CurrentColumn)
                Dim txtCurrentState = New TextBlock With {.Text = states(i).DispName, .VerticalAlignment = VerticalAlignment.Center, 
                                                          .HorizontalAlignment = HorizontalAlignment.Center}
                Grid.SetColumn(txtCurrentState, i)
                mainControl.MainGrid.Children.Add(txtCurrentState)
            Next
        End Sub

#End Region
    End Class
End Namespace
