' Holds the list of job purger configurations. The getter and setter both route the list through
' ConfigurationService, so its items are converted to typed configurations.
Imports System.Collections.ObjectModel
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Utils
Imports Zalnomex.Common.Vault.Services
Namespace Models

	Public Class JobPurging
		Inherits ConfigurationBase

		Private Property _jobPurgers As ObservableCollection(Of Object)

		''' <summary>
		''' Gets or sets JobPurgers.
		''' </summary>
		''' <value>The JobPurgers.</value>
		Public Property JobPurgers As ObservableCollection(Of Object)
			Get
				' Lazy creation means the getter never returns Nothing.
				If _jobPurgers Is Nothing Then
					_jobPurgers = New ObservableCollection(Of Object)
				End If

				' This catches items that entered without the setter, such as raw deserialized
				' objects. Only the first item is checked, so a list that starts with a JobPurger
				' is returned unchanged.
				If Not _jobPurgers.IsNullOrEmpty AndAlso TypeOf _jobPurgers.First IsNot JobPurger Then
					_jobPurgers = ConfigurationService.ToCommonConfigurations(_jobPurgers)
				End If

				Return _jobPurgers
			End Get
			Set(ByVal value As ObservableCollection(Of Object))
				' Reading JobPurgers here can itself convert or create the stored list before the
				' comparison runs.
				If Object.Equals(Me.JobPurgers, value) Then Return
				_jobPurgers = value

				If _jobPurgers IsNot Nothing Then
					_jobPurgers = ConfigurationService.ToCommonConfigurations(_jobPurgers)
				End If
				OnAutoPropertyChanged()

			End Set
		End Property

		Public Sub New()
			MyBase.New("JobPurging", "JobPurging")
		End Sub
	End Class

End Namespace
