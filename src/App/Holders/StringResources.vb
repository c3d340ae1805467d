''' <summary>
''' Stand-in for the program's hidden string table. The real table is not part of these sources and
''' this stand-in decodes nothing: every string reads as Nothing.
''' </summary>
Namespace Global.App.Holders

Friend Module StringResources

	Public Function GetString(offset As Integer) As String
		Return Nothing
	End Function

End Module

End Namespace
