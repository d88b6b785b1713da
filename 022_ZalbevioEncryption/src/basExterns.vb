Module basExterns

	''' <summary>
	''' Declare defaults to Ansi, so these strings are passed as ANSI.
	''' </summary>
	Public Declare Sub egfh Lib "MELTEDORCrypt10.dll" (ByVal sIn As String, ByVal sOut As String, ByVal sKey As String)
	Public Declare Sub iklj Lib "MELTEDORCrypt10.dll" (ByVal sIn As String, ByVal sOut As String, ByVal sKey As String)

End Module
