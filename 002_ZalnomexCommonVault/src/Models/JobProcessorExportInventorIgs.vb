' Holds settings for an Inventor IGES export job attached as igs, with only a parameterless
' constructor and one extra string option.
Imports Zalnomex.Common.Vault.Enums

Namespace Models
Public Class JobProcessorExportInventorIgs
	Inherits JobProcessorExportInventorModelBase
	Public Sub New()
		MyBase.New("Inventor igs", "Inventor.Create.igs")
		Me.AttachmentType = AttachmentType.igs

	End Sub

	Public Property GeometryType() As String
		Get
			Return m_GeometryType
		End Get
		Set
			If String.Equals(m_GeometryType, Value, StringComparison.Ordinal) Then
				Return
			End If
			m_GeometryType = Value
			OnPropertyChanged(JobProcessorOptionsDefault.GeometryType)
		End Set
	End Property

	''' <summary>
	''' This stays Nothing until assigned, since the constructor leaves it unset.
	''' </summary>
	Private m_GeometryType As String
End Class
End Namespace
