Imports System.IO
Imports System.Reflection
Imports Zalnomex.Extension.Services

Namespace Zalnomex.Loader.Vault
	''' <summary>
	''' Finds the entries of the extensions: the extension assemblies (Zalnomex.Extension.*.dll) lie in
	''' the install folder of the extensions.
	''' </summary>
	Public Class Functions

		''' <summary>
		''' The job types the extensions' job-processor entries register.
		''' </summary>
		Public Shared Function GetRegistredJobs() As IEnumerable(Of String)
			Return CreateEntries(Of Common.Extension.Entries.JobProcessor)().SelectMany(Function(x) x.SupportedJobs).Distinct().ToArray()
		End Function

		''' <summary>
		''' One new instance of every class of the extension assemblies that derives from T.
		''' </summary>
		Friend Shared Function CreateEntries(Of T)() As List(Of T)
			Dim entries As New List(Of T)
			For Each assemblyFile In Directory.GetFiles(ExtensionService.VaultExplorerInstallPath, "Zalnomex.Extension.*.dll")
				Dim name = AssemblyName.GetAssemblyName(assemblyFile)
				Dim extensionAssembly = If(AppDomain.CurrentDomain.GetAssemblies().FirstOrDefault(Function(x) x.GetName().Name = name.Name), Assembly.LoadFrom(assemblyFile))
				Dim types As Type()
				Try
					types = extensionAssembly.GetTypes()
				Catch ex As ReflectionTypeLoadException
					' Types that can't load here (views, where no WPF is installed) are no entries.
					types = ex.Types.Where(Function(x) x IsNot Nothing).ToArray()
				End Try
				For Each entryType In types.Where(Function(x) IsEntry(GetType(T), x))
					entries.Add(CType(Activator.CreateInstance(entryType), T))
				Next
			Next
			Return entries
		End Function

		Private Shared Function IsEntry(entryBase As Type, candidate As Type) As Boolean
			Try
				Return entryBase.IsAssignableFrom(candidate) AndAlso Not candidate.IsAbstract AndAlso candidate IsNot entryBase
			Catch ex As TypeLoadException
				' A type whose fields need what is not installed here (WPF) is no entry of this host.
				Return False
			End Try
		End Function

	End Class
End Namespace
