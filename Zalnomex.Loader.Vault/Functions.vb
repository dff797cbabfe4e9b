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
				For Each entryType In types.Where(Function(x) GetType(T).IsAssignableFrom(x) AndAlso Not x.IsAbstract AndAlso x IsNot GetType(T))
					entries.Add(CType(Activator.CreateInstance(entryType), T))
				Next
			Next
			Return entries
		End Function

	End Class
End Namespace
