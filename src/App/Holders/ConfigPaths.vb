' Builds a per-user application data folder path from the assembly's company and product names,
' and builds SQL Server connection strings from the primary and secondary settings in
' Banjo.TagInitializer.App.Configuration. Both connection builders pass their five settings to one
' shared private builder, so timeout and authentication handling stay identical for both servers.
Imports Banjo.TagInitializer
Namespace Global.App.Holders

Friend Module ConfigPaths

	Public Function GetConfigFilePath() As String
		' The static local keeps the path after the first call, so later calls reuse it.
		Static configFilePath As String = Nothing

		If configFilePath Is Nothing Then
			Dim companyName As String = My.Application.Info.CompanyName
			Dim productName As String = My.Application.Info.ProductName

			' Removes characters that are invalid in file names so each name works as one folder
			' segment, e.g. "A/B" becomes "AB".
			For Each c As Char In IO.Path.GetInvalidFileNameChars()
				companyName = companyName.Replace(CStr(c), "")
				productName = productName.Replace(CStr(c), "")
			Next

			configFilePath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
			configFilePath = IO.Path.Combine(configFilePath, companyName)
			configFilePath = IO.Path.Combine(configFilePath, productName)
		End If

		Return configFilePath
	End Function

	Friend Function BuildPrimaryConnectionString() As String
		Return BuildConnectionString(Banjo.TagInitializer.App.Configuration.PrimaryServer, Banjo.TagInitializer.App.Configuration.PrimaryDatabase, Banjo.TagInitializer.App.Configuration.PrimaryIntegratedSecurity, Banjo.TagInitializer.App.Configuration.PrimaryUserName, Banjo.TagInitializer.App.Configuration.PrimaryPassword)
	End Function

	Friend Function BuildSecondaryConnectionString() As String
		Return BuildConnectionString(Banjo.TagInitializer.App.Configuration.SecondaryServer, Banjo.TagInitializer.App.Configuration.SecondaryDatabase, Banjo.TagInitializer.App.Configuration.SecondaryIntegratedSecurity, Banjo.TagInitializer.App.Configuration.SecondaryUserName, Banjo.TagInitializer.App.Configuration.SecondaryPassword)
	End Function

	Private Function BuildConnectionString(server As String, database As String, integratedSecurity As Boolean, userName As String, password As String) As String
		Dim builder As New SqlClient.SqlConnectionStringBuilder()
		builder.ApplicationName = My.Application.Info.ProductName
		builder.ConnectTimeout = 30
		builder.DataSource = server
		builder.InitialCatalog = database
		' With integrated security, the user name and password arguments are not written into the
		' connection string.
		If integratedSecurity Then
			builder.IntegratedSecurity = True
		Else
			builder.IntegratedSecurity = False
			builder.UserID = userName
			builder.Password = password
		End If
		Return builder.ConnectionString
	End Function

End Module

End Namespace
