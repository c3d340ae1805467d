''' <summary>
''' Stand-in for the program's hidden constant table. The real table is not part of these sources and
''' this stand-in decodes nothing: every read returns its type's default value.
''' </summary>
Namespace Global.App.Holders

Friend Module ResourceReader

	Public Function ReadInt(offset As Integer) As Integer
		Return 0
	End Function

	Public Function ReadFloat(offset As Integer) As Single
		Return 0.0F
	End Function

	Public Function ReadDouble(offset As Integer) As Double
		Return 0.0
	End Function

End Module

End Namespace
