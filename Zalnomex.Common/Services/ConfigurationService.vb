Imports System.IO
Imports System.Windows.Forms
Imports Newtonsoft.Json

Namespace Services
    ''' <summary>
    ''' JSON reading and writing of configurations. The overloads without a path ask the user for
    ''' the file. Base of the configuration services of the vault and extension layers.
    ''' </summary>
    Public Class ConfigurationService

        Private Const JsonFileFilter As String = "JSON files (*.json)|*.json|All files (*.*)|*.*"

        ''' <summary>
        ''' Serializes the value and asks the user where to save it. Returns the JSON; nothing is
        ''' written when the dialog is cancelled.
        ''' </summary>
        Public Shared Function SerializeToJsonString(value As Object) As String
            Using dialog As New SaveFileDialog With {.Filter = JsonFileFilter, .DefaultExt = ".json"}
                If dialog.ShowDialog() = DialogResult.OK Then Return SerializeToJsonString(value, dialog.FileName)
            End Using
            Return JsonConvert.SerializeObject(value, Formatting.Indented)
        End Function

        ''' <summary>
        ''' Serializes the value into the file (its folder is created if missing) and returns the
        ''' JSON.
        ''' </summary>
        Public Shared Function SerializeToJsonString(value As Object, fileName As String) As String
            Dim json = JsonConvert.SerializeObject(value, Formatting.Indented)
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(fileName)))
            File.WriteAllText(fileName, json)
            Return json
        End Function

        Public Shared Function DeserializeJsonString(Of T)(json As String) As T
            Return JsonConvert.DeserializeObject(Of T)(json)
        End Function

        ''' <summary>
        ''' Asks the user for a JSON file and reads it; Nothing when the dialog is cancelled.
        ''' </summary>
        Public Shared Function DeserializeJsonStringFromDisc(Of T)() As T
            Using dialog As New OpenFileDialog With {.Filter = JsonFileFilter, .Multiselect = False}
                If dialog.ShowDialog() = DialogResult.OK Then Return DeserializeJsonStringFromDisc(Of T)(dialog.FileName)
            End Using
            Return Nothing
        End Function

        Public Shared Function DeserializeJsonStringFromDisc(Of T)(fileName As String) As T
            Return DeserializeJsonString(Of T)(File.ReadAllText(fileName))
        End Function

    End Class
End Namespace
