' The host example: does the part of the hosts (explorer, job processor, server) over a stand-in store folder.
Module Program
	Function Main(args As String()) As Integer
		Console.WriteLine("usage: Host STORE-FOLDER VERB [ARGUMENTS...]")
		Return 1
	End Function
End Module
