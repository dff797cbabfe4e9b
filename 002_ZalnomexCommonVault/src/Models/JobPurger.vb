Imports System.Collections.ObjectModel
Imports System.Xml.Serialization
Imports Zalnomex.Common.Models
Imports Zalnomex.Common.Vault.Enums
Namespace Models


	''' <summary>
	''' Class JobPurger.
	''' </summary>
	Public Class JobPurger
		Inherits ConfigurationBase


		''' <summary>
		''' Gets or sets the error message.
		''' </summary>
		''' <value>The error message.</value>
		<XmlElement>
		 Public Property ErrorMessage As String

		''' <summary>
		''' Gets or sets a value indicating whether [only specified jobs].
		''' </summary>
		''' <value><c>true</c> if [only specified jobs]; otherwise, <c>false</c>.</value>
		<XmlElement>
		 Public Property OnlySpecifiedJobs As Boolean

		''' <summary>
		''' Gets or sets the jobs name.
		''' </summary>
		''' <value>The job names.</value>
		<XmlElement>
		 Public Property JobNames As ObservableCollection(Of JobNameBase) = New ObservableCollection(Of JobNameBase)

		''' <summary>
		''' Gets or sets the Job purge action.
		''' </summary>
		''' <value>The  Job purge action.</value>
		<XmlElement>
		 Public Property Action As JobPurgeAction

		''' <summary>
		''' Initializes a new instance of the <see cref="JobPurger"/> class.
		''' </summary>
		Public Sub New()
			' The same text is passed as both base constructor arguments. JobNames starts as an
			' empty collection instead of Nothing, so callers can add job names right away without
			' a null check.
			MyBase.New("JobPurger", "JobPurger")

		End Sub
	End Class
End Namespace
