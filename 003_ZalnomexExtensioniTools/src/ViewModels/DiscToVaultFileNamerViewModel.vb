' Holds the names used when bringing a file from disc into the Vault: the full path, the file name
' with its extension, a proposed new name without an extension, and a flag for deleting the
' original. The constructor derives the last two names from the path it is given. Each setter
' raises PropertyChanged only when the value really changes, so bound views are not refreshed
' needlessly.
Imports System.ComponentModel
Imports System.IO

Namespace ViewModels

	Public Class DiscToVaultFileNamerViewModel
		Implements INotifyPropertyChanged

#Region "Notify Property Changed"

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region

#Region "Property Changed"

		Protected Sub OnPropertyChanged(eventArgs As PropertyChangedEventArgs)
			RaiseEvent PropertyChanged(Me, eventArgs)
		End Sub

#End Region

#Region "Properties"

		Private _CurrentFullFilename As String
		Public Property CurrentFullFilename As String
			Get
				Return _CurrentFullFilename
			End Get
			Set(value As String)
				' String.Equals compares ordinally and accepts Nothing on either side, so
				' assigning identical text, or Nothing twice, raises no event.
				If String.Equals(_CurrentFullFilename, value) Then Exit Property
				_CurrentFullFilename = value
				OnPropertyChanged(New PropertyChangedEventArgs(NameOf(CurrentFullFilename)))
			End Set
		End Property

		Private _CurrentFilename As String
		Public Property CurrentFilename As String
			Get
				Return _CurrentFilename
			End Get
			Set(value As String)
				If String.Equals(_CurrentFilename, value) Then Exit Property
				_CurrentFilename = value
				OnPropertyChanged(New PropertyChangedEventArgs(NameOf(CurrentFilename)))
			End Set
		End Property

		Private _NewFilename As String
		Public Property NewFilename As String
			Get
				Return _NewFilename
			End Get
			Set(value As String)
				If String.Equals(_NewFilename, value) Then Exit Property
				_NewFilename = value
				OnPropertyChanged(New PropertyChangedEventArgs(NameOf(NewFilename)))
			End Set
		End Property

		Private _DeleteOriginalFile As Boolean = False
		Public Property DeleteOriginalFile As Boolean
			Get
				Return _DeleteOriginalFile
			End Get
			Set(value As Boolean)
				If _DeleteOriginalFile = value Then Exit Property
				_DeleteOriginalFile = value
				OnPropertyChanged(New PropertyChangedEventArgs(NameOf(DeleteOriginalFile)))
			End Set
		End Property

#End Region

#Region "Constructors"

		''' <summary>
		''' For "C:\Temp\part.ipt", CurrentFilename becomes "part.ipt" and NewFilename becomes
		''' "part", ready for the user to edit.
		''' </summary>
		Public Sub New(filename As String)
			CurrentFullFilename = filename
			CurrentFilename = Path.GetFileName(filename)
			NewFilename = Path.GetFileNameWithoutExtension(filename)
		End Sub

#End Region

	End Class

End Namespace
