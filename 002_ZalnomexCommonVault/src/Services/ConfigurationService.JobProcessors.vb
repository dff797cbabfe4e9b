' Turns a loosely typed list of saved job processor entries into an observable collection of
' JobProcessorContainer, then tops it up with built-in defaults. Entries that are already
' JobProcessorContainer instances pass through unchanged. Any other entry is rendered with
' ToString and deserialized from JSON with Json.NET. After conversion, each default is appended
' only when no entry has its exact name, so stored entries take precedence over defaults. Running
' the method again on its own output adds nothing.
Imports System.IO
Imports Autodesk.Connectivity.WebServices
Imports Autodesk.DataManagement.Client.Framework
Imports Newtonsoft.Json
Imports Zalnomex.Common.Vault.Models
Imports Zalnomex.Common.Vault.Properties

Namespace Services
    Partial Public Class ConfigurationService
        Inherits Zalnomex.Common.Services.ConfigurationService

        ''' <summary>
        ''' Returns a new collection and leaves the input untouched. Stored entries come first in
        ''' input order, followed by the missing defaults in the order written below. Each default
        ''' check scans the whole collection with Any, so the cost grows with both input size and
        ''' the number of defaults.
        ''' </summary>
        Public Shared Function ToJobProcessorsContainers(ByVal jobProcessorsContainers As IEnumerable(Of Object)) As ObjectModel.ObservableCollection(Of JobProcessorContainer)

            Dim observableJpContainers As New ObjectModel.ObservableCollection(Of JobProcessorContainer)
            ' A null input returns an empty collection before any defaults are appended. An empty
            ' but non-null input instead produces the full default set: 39 entries, or 42 when the
            ' professional-only preprocessors are added.
            If jobProcessorsContainers Is Nothing Then
                Return observableJpContainers
            End If

            For Each jpContainer In jobProcessorsContainers
                ' TryCast yields Nothing for any element that is not a JobProcessorContainer, such
                ' as a JSON object read back from settings, and that element takes the
                ' deserialization path instead.
                Dim jobProc = TryCast(jpContainer, JobProcessorContainer)

                If jobProc IsNot Nothing Then
                    observableJpContainers.Add(jobProc)
                Else
                    ' The element's ToString must produce JSON that maps onto
                    ' JobProcessorContainer. Malformed text makes Json.NET throw, and the
                    ' exception leaves this method with no partial result. A null element fails at
                    ' ToString before deserialization starts.
                    Dim newJobProcessorContainer As JobProcessorContainer =
                                JsonConvert.DeserializeObject(Of JobProcessorContainer)(jpContainer.ToString)
                    observableJpContainers.Add(newJobProcessorContainer)
                End If
            Next

            ' Defaults are matched by Name only. A stored entry called "PreProcessor - File" keeps
            ' whatever second value it was saved with, and no default copy is added beside it. For
            ' example, input holding just "Inventor pdf" returns that entry first, then every
            ' other default after it.
            If Not observableJpContainers.Any(Function(x) x.Name = "PreProcessor - File") Then _
                observableJpContainers.Add(New JobProcessorContainer("PreProcessor - File", "PreProcessFile"))

            ' The edition check runs on every call. On a non-professional vault these three
            ' preprocessors are not added as defaults, but stored entries with the same names are
            ' still kept from the input.
            If VaultService.Instance.IsProfessional Then
                If Not observableJpContainers.Any(Function(x) x.Name = "PreProcessor - Item") Then _
                    observableJpContainers.Add(New JobProcessorContainer("PreProcessor - Item", "PreProcessItem"))

                If Not observableJpContainers.Any(Function(x) x.Name = "PreProcessor - Change Order") Then _
                    observableJpContainers.Add(
                        New JobProcessorContainer("PreProcessor - Change Order", "PreProcessChangeOrder"))

                If Not observableJpContainers.Any(Function(x) x.Name = "PreProcessor - Custom Object") Then _
                    observableJpContainers.Add(
                        New JobProcessorContainer("PreProcessor - Custom Object", "PreProcessCustomObject"))
            End If

            ' Each block below follows the same pattern: the first constructor argument is the
            ' display name tested in the Any check, and the second is a dotted identifier passed
            ' to the constructor. Renaming a display name here makes an older stored entry with
            ' the old name stop suppressing this default, so both would appear.
            If Not observableJpContainers.Any(Function(x) x.Name = "Inventor pdf") Then _
                observableJpContainers.Add(New JobProcessorContainer("Inventor pdf", "Inventor.Create.pdf"))
            If Not observableJpContainers.Any(Function(x) x.Name = "Inventor pdf3d") Then _
                observableJpContainers.Add(New JobProcessorContainer("Inventor pdf3d", "Inventor.Create.pdf3d"))
            If Not observableJpContainers.Any(Function(x) x.Name = "Inventor dwf") Then _
                observableJpContainers.Add(New JobProcessorContainer("Inventor dwf", "Inventor.Create.dwf"))
            If Not observableJpContainers.Any(Function(x) x.Name = "Inventor rfa") Then _
                observableJpContainers.Add(New JobProcessorContainer("Inventor rfa", "Inventor.Create.rfa"))
            If Not observableJpContainers.Any(Function(x) x.Name = "Inventor ifc") Then _
                observableJpContainers.Add(New JobProcessorContainer("Inventor ifc", "Inventor.Create.ifc"))
            If Not observableJpContainers.Any(Function(x) x.Name = "Inventor adsk") Then _
                observableJpContainers.Add(New JobProcessorContainer("Inventor adsk", "Inventor.Create.adsk"))
            If Not observableJpContainers.Any(Function(x) x.Name = "Inventor stp") Then _
                observableJpContainers.Add(New JobProcessorContainer("Inventor stp", "Inventor.Create.stp"))
            If Not observableJpContainers.Any(Function(x) x.Name = "Inventor sat") Then _
                observableJpContainers.Add(New JobProcessorContainer("Inventor sat", "Inventor.Create.sat"))
            If Not observableJpContainers.Any(Function(x) x.Name = "Inventor igs") Then _
                observableJpContainers.Add(New JobProcessorContainer("Inventor igs", "Inventor.Create.igs"))
            If Not observableJpContainers.Any(Function(x) x.Name = "Inventor jt") Then _
                observableJpContainers.Add(New JobProcessorContainer("Inventor jt", "Inventor.Create.jt"))
            If Not observableJpContainers.Any(Function(x) x.Name = "Inventor x_t") Then _
                observableJpContainers.Add(New JobProcessorContainer("Inventor x_t", "Inventor.Create.x_t"))
            If Not observableJpContainers.Any(Function(x) x.Name = "Inventor x_b") Then _
                observableJpContainers.Add(New JobProcessorContainer("Inventor x_b", "Inventor.Create.x_b"))
            If Not observableJpContainers.Any(Function(x) x.Name = "Inventor stl") Then _
                observableJpContainers.Add(New JobProcessorContainer("Inventor stl", "Inventor.Create.stl"))
            If Not observableJpContainers.Any(Function(x) x.Name = "Inventor obj") Then _
                observableJpContainers.Add(New JobProcessorContainer("Inventor obj", "Inventor.Create.obj"))
            ' The display name and identifier differ in shape here ("sheet metal dxf" versus
            ' "SheetMetal.dxf"), so only the display name is what the duplicate check compares.
            If Not observableJpContainers.Any(Function(x) x.Name = "Inventor sheet metal dxf") Then _
                observableJpContainers.Add(
                    New JobProcessorContainer("Inventor sheet metal dxf", "Inventor.Create.SheetMetal.dxf"))
            If Not observableJpContainers.Any(Function(x) x.Name = "Inventor dwg") Then _
                observableJpContainers.Add(New JobProcessorContainer("Inventor dwg", "Inventor.Create.dwg"))
            If Not observableJpContainers.Any(Function(x) x.Name = "Inventor dwg3d") Then _
                observableJpContainers.Add(New JobProcessorContainer("Inventor dwg3d", "Inventor.Create.dwg3d"))
            If Not observableJpContainers.Any(Function(x) x.Name = "Inventor dxf") Then _
                observableJpContainers.Add(New JobProcessorContainer("Inventor dxf", "Inventor.Create.dxf"))
            If Not observableJpContainers.Any(Function(x) x.Name = "Inventor image") Then _
                observableJpContainers.Add(New JobProcessorContainer("Inventor image", "Inventor.Create.image"))
            If Not observableJpContainers.Any(Function(x) x.Name = "Inventor print") Then _
                observableJpContainers.Add(New JobProcessorContainer("Inventor print", "Inventor.print"))
            If Not observableJpContainers.Any(Function(x) x.Name = "Inventor iLogic") Then _
                observableJpContainers.Add(New JobProcessorContainer("Inventor iLogic", "Inventor.iLogic"))

            ' These two defaults have no edition condition, unlike the preprocessors added inside
            ' the professional branch above.
            If Not observableJpContainers.Any(Function(x) x.Name = "Image") Then _
                observableJpContainers.Add(New JobProcessorContainer("Image", "Image.Create"))
            If Not observableJpContainers.Any(Function(x) x.Name = "Entity to disc - file") Then _
                observableJpContainers.Add(New JobProcessorContainer("Entity to disc - file", "EntityToDisc.File"))

            If Not observableJpContainers.Any(Function(x) x.Name = "Watermark - pdf") Then _
                observableJpContainers.Add(New JobProcessorContainer("Watermark - pdf", "Watermark.pdf"))


            ' The AutoCAD defaults are appended after the Inventor, image, entity and watermark
            ' defaults, which fixes their position in the returned collection when none were
            ' stored.
            If Not observableJpContainers.Any(Function(x) x.Name = "Autocad dxf") Then _
                observableJpContainers.Add(New JobProcessorContainer("Autocad dxf", "Autocad.Create.dxf"))
            If Not observableJpContainers.Any(Function(x) x.Name = "Autocad dwg") Then _
                observableJpContainers.Add(New JobProcessorContainer("Autocad dwg", "Autocad.Create.dwg"))
            If Not observableJpContainers.Any(Function(x) x.Name = "Autocad pdf") Then _
                observableJpContainers.Add(New JobProcessorContainer("Autocad pdf", "Autocad.Create.pdf"))
            If Not observableJpContainers.Any(Function(x) x.Name = "Autocad electrical project pdf") Then _
                observableJpContainers.Add(
                    New JobProcessorContainer("Autocad electrical project pdf", "Autocad.Create.ElectricalProject.pdf"))
            If Not observableJpContainers.Any(Function(x) x.Name = "Autocad dwf") Then _
                observableJpContainers.Add(New JobProcessorContainer("Autocad dwf", "Autocad.Create.dwf"))

            ' Like every default here, this entry is added only when its exact name is missing.
            If Not observableJpContainers.Any(Function(x) x.Name = "Entity delete - attachment") Then _
                observableJpContainers.Add(
                    New JobProcessorContainer("Entity delete - attachment", "EntityDelete.Attachment"))

            If Not observableJpContainers.Any(Function(x) x.Name = "Detach attachments from item") Then _
                observableJpContainers.Add(
                    New JobProcessorContainer("Detach attachments from item", "DetachAttachmentsFromItem"))

            ' The office document defaults follow the same pattern; each one is skipped
            ' independently, so a stored "Word pdf" suppresses only that one entry.
            If Not observableJpContainers.Any(Function(x) x.Name = "Word pdf") Then _
                observableJpContainers.Add(New JobProcessorContainer("Word pdf", "Word.Create.pdf"))
            If Not observableJpContainers.Any(Function(x) x.Name = "Excel pdf") Then _
                observableJpContainers.Add(New JobProcessorContainer("Excel pdf", "Excel.Create.pdf"))
            If Not observableJpContainers.Any(Function(x) x.Name = "Visio pdf") Then _
                observableJpContainers.Add(New JobProcessorContainer("Visio pdf", "Visio.Create.pdf"))
            If Not observableJpContainers.Any(Function(x) x.Name = "Powerpoint pdf") Then _
                observableJpContainers.Add(New JobProcessorContainer("Powerpoint pdf", "Powerpoint.Create.pdf"))

            ' "Item update" and "Item update definition" are distinct names, so an existing "Item
            ' update" entry does not stop the definition default from being added.
            If Not observableJpContainers.Any(Function(x) x.Name = "Item update") Then _
                observableJpContainers.Add(New JobProcessorContainer("Item update", "Item.Update"))

            If Not observableJpContainers.Any(Function(x) x.Name = "Item update definition") Then _
                observableJpContainers.Add(
                    New JobProcessorContainer("Item update definition", "Item.Update.Definition"))

            ' This default comes last, so it ends the list whenever it was absent from the input.
            If Not observableJpContainers.Any(Function(x) x.Name = "Queue jobgroup") Then _
                observableJpContainers.Add(New JobProcessorContainer("Queue jobgroup", "QueueJobGroup"))

            ' The result holds every converted input entry plus the missing defaults. Because
            ' duplicates are judged only by name, any duplicate names already present in the input
            ' survive as they are.
            Return observableJpContainers
        End Function
    End Class
End Namespace
