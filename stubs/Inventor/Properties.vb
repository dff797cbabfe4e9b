' Stand-in for the CAD program's API: the document's property sets ("iProperties"). The standard sets
' and names are those the project's code reads and writes; values set by the code are kept and saved
' with the document.

Imports System.IO

Namespace Inventor

	Public Class PropertySets
		Inherits ItemCollection(Of PropertySet)

		Friend ReadOnly Document As Document

		Friend Sub New(document As Document)
			Me.Document = document
		End Sub

		Friend Overrides Function Matches(entry As PropertySet, name As String) As Boolean
			Return String.Equals(entry.Name, name, StringComparison.OrdinalIgnoreCase) OrElse
				String.Equals(entry.InternalName, name, StringComparison.OrdinalIgnoreCase) OrElse
				String.Equals(entry.DisplayName, name, StringComparison.OrdinalIgnoreCase)
		End Function

		Friend Function Find(name As String) As PropertySet
			Return List.FirstOrDefault(Function(x) Matches(x, name))
		End Function

		Friend Function AddSet(name As String, displayName As String, internalName As String) As PropertySet
			Dim propertySet As New PropertySet(Me, name, displayName, internalName)
			List.Add(propertySet)
			Return propertySet
		End Function

#Region "Standard sets"

		Friend Const SummaryInformationId As String = "{F29F85E0-4FF9-1068-AB91-08002B27B3D9}"
		Friend Const DocumentSummaryInformationId As String = "{D5CDD502-2E9C-101B-9397-08002B2CF9AE}"
		Friend Const DesignTrackingId As String = "{32853F0F-3444-11D1-9E93-0060B03C1CA6}"
		Friend Const UserDefinedId As String = "{D5CDD505-2E9C-101B-9397-08002B2CF9AE}"
		Friend Const DocumentSubTypeName As String = "Document SubType"
		''' <summary>The project reads the document subtype as property 31 of the design tracking set.</summary>
		Friend Const DocumentSubTypePropId As Integer = 31

		Private Shared ReadOnly SummaryNames As String() = {"Title", "Subject", "Author", "Keywords", "Comments", "Last Saved By", "Revision Number", "Thumbnail"}
		Private Shared ReadOnly SummaryIds As Integer() = {2, 3, 4, 5, 6, 8, 9, 17}
		Private Shared ReadOnly DocumentSummaryNames As String() = {"Category", "Manager", "Company"}
		Private Shared ReadOnly DocumentSummaryIds As Integer() = {2, 14, 15}
		''' <summary>Numbered from 16 in this order, which puts Document SubType at 31.</summary>
		Private Shared ReadOnly DesignTrackingNames As String() = {
			"Creation Time", "Part Number", "Project", "Cost Center", "Checked By", "Date Checked", "Engr Approved By",
			"Engr Date Approved", "User Status", "Material", "Part Property Revision Id", "Catalog Web Link", "Part Icon",
			"Description", "Vendor", DocumentSubTypeName, "Document SubType Name", "Proxy Refresh Date", "Mfg Approved By",
			"Mfg Date Approved", "Cost", "Standard", "Design Status", "Designer", "Engineer", "Authority",
			"Parameterized Template", "Template Row", "External Property Revision Id", "Standard Revision", "Manufacturer",
			"Standards Organization", "Language", "Defer Updates", "Size Designation", "Categories", "Stock Number",
			"Weld Material", "Mass", "SurfaceArea", "Volume", "Density", "Valid MassProps", "Flat Pattern Width",
			"Flat Pattern Length", "Flat Pattern Area", "Sheet Metal Rule", "Last Updated With", "Sheet Metal Width",
			"Sheet Metal Length", "Sheet Metal Area", "Material Identifier", "Flat Pattern Defer Update"}

		''' <summary>
		''' The sets of a document that has no stored state: the standard names with values taken from
		''' the file (its name, creation time and kind).
		''' </summary>
		Friend Sub AddStandardSets(fullFileName As String, subType As String, subTypeName As String)
			Dim summary = AddSet("Inventor Summary Information", "Summary Information", SummaryInformationId)
			For i = 0 To SummaryNames.Length - 1
				summary.AddProperty(SummaryNames(i), SummaryIds(i), If(SummaryNames(i) = "Thumbnail", Nothing, ""))
			Next
			Dim documentSummary = AddSet("Inventor Document Summary Information", "Document Summary Information", DocumentSummaryInformationId)
			For i = 0 To DocumentSummaryNames.Length - 1
				documentSummary.AddProperty(DocumentSummaryNames(i), DocumentSummaryIds(i), "")
			Next
			Dim designTracking = AddSet("Design Tracking Properties", "Design Tracking Properties", DesignTrackingId)
			Dim created = If(System.IO.File.Exists(fullFileName), System.IO.File.GetCreationTime(fullFileName), Date.Now)
			For i = 0 To DesignTrackingNames.Length - 1
				Dim name = DesignTrackingNames(i)
				Dim value As Object
				Select Case name
					Case "Creation Time" : value = created
					Case "Part Number" : value = Path.GetFileNameWithoutExtension(fullFileName)
					Case DocumentSubTypeName : value = subType
					Case "Document SubType Name" : value = subTypeName
					Case "Part Icon" : value = Nothing
					Case Else : value = ""
				End Select
				' Ids run in list order from 16, which puts Description at 29 as in the library
				' but gives other names ids the library does not use: there Part Number has id 5,
				' here it gets 17, so ItemByPropId(5) on this set throws here instead of returning
				' Part Number.
				designTracking.AddProperty(name, 16 + i, value)
			Next
			AddSet("Inventor User Defined Properties", "User Defined Properties", UserDefinedId)
		End Sub

#End Region

		Friend Function ToStore() As List(Of StoredPropertySet)
			Return List.Select(Function(s) New StoredPropertySet With {
				.Name = s.Name, .DisplayName = s.DisplayName, .InternalName = s.InternalName,
				.Properties = s.List.Select(Function(p) StoredProperty.FromValue(p.Name, p.PropId, p.BaseValue)).ToList()}).ToList()
		End Function

		''' <summary>Lays stored sets over the standard ones: stored values replace the defaults, other sets and names are added.</summary>
		Friend Sub FromStore(sets As IEnumerable(Of StoredPropertySet))
			For Each storedSet In sets
				Dim propertySet = If(Find(If(storedSet.InternalName, storedSet.Name)), AddSet(storedSet.Name, If(storedSet.DisplayName, storedSet.Name), storedSet.InternalName))
				For Each storedProperty In storedSet.Properties
					Dim existing = propertySet.List.FirstOrDefault(Function(x) propertySet.Matches(x, storedProperty.Name))
					If existing Is Nothing Then
						propertySet.AddProperty(storedProperty.Name, storedProperty.PropId, storedProperty.ToValue())
					Else
						existing.BaseValue = storedProperty.ToValue()
					End If
				Next
			Next
		End Sub

	End Class

	Public Class PropertySet
		Inherits ItemCollection(Of [Property])

		Friend ReadOnly Parent As PropertySets

		Public ReadOnly Property Name As String
		Public ReadOnly Property DisplayName As String
		Public ReadOnly Property InternalName As String

		Friend Sub New(parent As PropertySets, name As String, displayName As String, internalName As String)
			Me.Parent = parent
			Me.Name = name
			Me.DisplayName = displayName
			Me.InternalName = internalName
		End Sub

		Friend Overrides Function Matches(entry As [Property], name As String) As Boolean
			Return String.Equals(entry.Name, name, StringComparison.OrdinalIgnoreCase)
		End Function

		Public Function ItemByPropId(propId As Integer) As [Property]
			Dim found = List.FirstOrDefault(Function(x) x.PropId = propId)
			If found Is Nothing Then Throw New ArgumentException($"No property with id {propId} in '{Name}'.", NameOf(propId))
			Return found
		End Function

		''' <summary>Adds a property; only the user defined set takes new ones, and a name is taken once.</summary>
		Public Function Add(propValue As Object, Optional name As String = Nothing, Optional propId As Object = Nothing) As [Property]
			If InternalName <> PropertySets.UserDefinedId Then Throw New InvalidOperationException($"'{Name}' takes no new properties.")
			If String.IsNullOrEmpty(name) Then Throw New ArgumentException("A new property needs a name.", NameOf(name))
			If List.Any(Function(x) Matches(x, name)) Then Throw New ArgumentException($"'{name}' exists already in '{Name}'.", NameOf(name))
			Dim id = If(propId Is Nothing, If(List.Any, List.Max(Function(x) x.PropId) + 1, 2), CInt(propId))
			Parent.Document?.MarkDirty()
			Return AddProperty(name, id, propValue)
		End Function

		Friend Function AddProperty(name As String, propId As Integer, value As Object) As [Property]
			Dim prop As New [Property](Me, name, propId, value)
			List.Add(prop)
			Return prop
		End Function

		Friend Sub Remove(prop As [Property])
			List.Remove(prop)
		End Sub

	End Class

	Public Class [Property]

		Friend ReadOnly Parent As PropertySet
		''' <summary>The value of the primary model state.</summary>
		Friend BaseValue As Object

		Public ReadOnly Property Name As String
		Public ReadOnly Property PropId As Integer

		Friend Sub New(parent As PropertySet, name As String, propId As Integer, value As Object)
			Me.Parent = parent
			Me.Name = name
			Me.PropId = propId
			BaseValue = value
		End Sub

		Public ReadOnly Property DisplayName As String
			Get
				Return Name
			End Get
		End Property

		''' <summary>
		''' The value in the active model state: a state other than the first reads and writes its
		''' own values, falling back on the primary one.
		''' </summary>
		Public Property Value As Object
			Get
				Dim state = Parent.Parent.Document?.ActiveStateValues
				If state IsNot Nothing AndAlso state.ContainsKey(Name) Then Return state(Name)
				Return BaseValue
			End Get
			Set(value As Object)
				Dim document = Parent.Parent.Document
				Dim state = document?.ActiveStateValues
				If state IsNot Nothing Then
					state(Name) = value
				Else
					BaseValue = value
				End If
				document?.MarkDirty()
			End Set
		End Property

		''' <summary>Only user defined properties can be deleted.</summary>
		Public Sub Delete()
			If Parent.InternalName <> PropertySets.UserDefinedId Then Throw New InvalidOperationException($"'{Name}' is a standard property and cannot be deleted.")
			Parent.Remove(Me)
			Parent.Parent.Document?.MarkDirty()
		End Sub

	End Class

End Namespace
