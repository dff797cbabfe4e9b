' Backs the parent folder condition configuration control by offering the All and Any choices for
' folder validation. When a ParentFolderCondition is assigned, it passes that condition's
' ConditionLists to the nested condition list control's view model and enables adding lists there.
' The owning control has to be passed in first, because the Configuration setter reaches through
' MainControl.
Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Enums

Namespace ViewModels

	Public Class ParentFolderConditionConfigurationControlViewModel

#Region " Declarations "

		Private Property _folderValidations As ObservableCollection(Of AllOrAny)

		Public Property FolderValidations As ObservableCollection(Of AllOrAny)
			Get
				' Built on first read as All followed by Any; a collection assigned through the
				' setter replaces it.
				If _folderValidations Is Nothing Then
					_folderValidations = New ObservableCollection(Of AllOrAny)
					_folderValidations.Add(AllOrAny.All)
					_folderValidations.Add(AllOrAny.Any)
				End If
				Return _folderValidations
			End Get
			Set(value As ObservableCollection(Of AllOrAny))
				_folderValidations = value
			End Set
		End Property

		Private Property _configuration As Models.ParentFolderCondition

		Public Property Configuration As Models.ParentFolderCondition
			Get
				Return _configuration
			End Get
			Set(value As Models.ParentFolderCondition)
				_configuration = value

				' Assigning Nothing leaves the nested control's lists and its enabled state
				' unchanged.
				If _configuration IsNot Nothing Then
					MainControl.ConditionListConfigurationControl.ViewModel.ConditionLists = _configuration.ConditionLists
					MainControl.ConditionListConfigurationControl.ViewModel.AddConditionListEnabled = True
				End If

			End Set
		End Property

		Public Property MainControl As Views.Controls.ParentFolderConditionConfigurationControl

#End Region

		Public Sub New(ByVal mainControl As Views.Controls.ParentFolderConditionConfigurationControl)
			Me.MainControl = mainControl
		End Sub

#Region " Methods "
#End Region

	End Class

End Namespace
