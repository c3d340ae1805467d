''' <summary>
''' Stand-ins for the program's hidden call proxies. What they call is not part of these sources:
''' each proxy does nothing and returns Nothing.
''' </summary>
Namespace Global.App.Holders

Friend Module InstanceHolder1292

	Public Sub Run()
	End Sub

End Module

Friend Module InstanceHolder0982

	Public Function Invoke(target As Object) As Object
		Return Nothing
	End Function

End Module

Friend Module StaticHolder0882

	Public Function Invoke(target As Object, value As Object) As Object
		Return Nothing
	End Function

End Module

End Namespace
