' Renders the open Inventor model to a bitmap image instead of running a translator add-in.
' SaveCopy overrides the base translation step and can switch off the display of work features,
' sketches and annotations. It then chooses a view and saves the active view's camera image to
' TargetFileFullName at the configured width and height. Every command and the camera go through
' InventorApplication, the full Inventor session, whatever UseInventor holds.
Imports Autodesk.Connectivity.Explorer.Extensibility
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
Imports Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties
Imports Autodesk.DataManagement.Client.Framework.Vault.Results
Imports Autodesk.DataManagement.Client.Framework.Vault.Settings
Imports Inventor
Imports Zalnomex.Common
Imports Zalnomex.Common.Extension
Imports Zalnomex.Common.Services
Imports Zalnomex.Common.Vault.Enums
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Services

Namespace Services
    Public Class JobProcessorExportInventorImageService
        Inherits JobProcessorExportInventorServiceBase

        ''' <summary>
        ''' Retypes the base configuration so that image settings such as HideWorkFeatures,
        ''' SetIsoView, View, Width and Height can be read. The cast throws InvalidCastException if
        ''' the constructor received a different configuration type.
        ''' </summary>
        Public Shadows ReadOnly Property JobConfiguration As JobProcessorExportInventorImage
            Get
                Return DirectCast(MyBase.JobConfiguration, JobProcessorExportInventorImage)
            End Get
        End Property

        Public Sub New(jobConfiguration As Object, jobData As JobData, inventorDocument As Document)
            MyBase.New(jobConfiguration, jobData, inventorDocument)
        End Sub

        Public Overrides Sub SaveCopy()
            If JobConfiguration.HideWorkFeatures Then
                ' Each of these commands is a toggle: executing it flips visibility. It is
                ' therefore run only when the button shows as pressed; running it on an unpressed
                ' button would switch that display on instead of off.
                Dim buttonDefinition As ButtonDefinition = DirectCast(InventorApplication.CommandManager.ControlDefinitions.Item("AppAllWorkfeaturesCmd"), ButtonDefinition)
                If buttonDefinition.Pressed Then buttonDefinition.Execute()
                buttonDefinition = DirectCast(InventorApplication.CommandManager.ControlDefinitions.Item("App3DSketchesVisibilityCmd"), ButtonDefinition)
                If buttonDefinition.Pressed Then buttonDefinition.Execute()
                buttonDefinition = DirectCast(InventorApplication.CommandManager.ControlDefinitions.Item("AppSketchesVisibilityCmd"), ButtonDefinition)
                If buttonDefinition.Pressed Then buttonDefinition.Execute()
                buttonDefinition = DirectCast(InventorApplication.CommandManager.ControlDefinitions.Item("AppSketchDimensionsVisibilityCmd"), ButtonDefinition)
                If buttonDefinition.Pressed Then buttonDefinition.Execute()
                buttonDefinition = DirectCast(InventorApplication.CommandManager.ControlDefinitions.Item("App3DAnnotationsVisibilityCmd"), ButtonDefinition)
                If buttonDefinition.Pressed Then buttonDefinition.Execute()
            End If


            ' SetIsoView takes precedence, and while it is set the View name is ignored. The zoom
            ' after switching to isometric fits the whole model into the frame before capture.
            If JobConfiguration.SetIsoView Then
                InventorApplication.CommandManager.ControlDefinitions.Item("AppIsometricViewCmd").Execute()
                InventorApplication.CommandManager.ControlDefinitions.Item("AppZoomAllCmd").Execute()
            ElseIf Not String.IsNullOrWhiteSpace(JobConfiguration.View) Then
                Dim _view As DesignViewRepresentation
                With DirectCast(InventorDocument.ComponentDefinition.RepresentationsManager, RepresentationsManager)
                    _view = .ActiveDesignViewRepresentation

                    ' The design view is found by an exact, case-sensitive name comparison. If no
                    ' representation matches, the current one stays active and the image shows it.
                    For Each view As DesignViewRepresentation In .DesignViewRepresentations
                        If view.Name = JobConfiguration.View Then
                            view.Activate()
                            Exit For
                        End If
                    Next
                End With
            End If

            ' The capture takes whatever the steps above left on screen, so the visibility and
            ' view changes must run before this call.
            InventorApplication.ActiveView.Camera.SaveAsBitmap(TargetFileFullName, JobConfiguration.Width, JobConfiguration.Height)
        End Sub
    End Class

End Namespace
