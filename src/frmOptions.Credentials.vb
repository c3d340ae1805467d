Partial Public Class frmOptions
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' True only when all three steps finish; any exception is shown to the user, the splash screen
	''' closed and False returned.
	''' </summary>
	Private Function EncryptCredentials(password As String) As Boolean
		' The three initializers share one connection, and Using disposes it before the success
		' message appears.
		Try
			Using connection As SqlClient.SqlConnection = ApplicationDatabase.GetDatabaseConnection()
				' This step runs first and is the only one given the password.
				SystemInformationManager.InitializeSystemVariable(connection, password)
				LocationManager.InitializeCurrentLocation(connection)
				LogonCredentialsManager.InitializeLogonCredentials(connection)
			End Using

			MessageBox.Show(My.Resources.PasswordChangeMessage1, My.Resources.PasswordChangeMessage2, MessageBoxButtons.OK, MessageBoxIcon.Information)
			Return True

		Catch ex As SqlClient.SqlException
			' SQL errors are caught before the general handler, so they get their own caption.
			MessageBox.Show(Helpers.ErrorDecoder.DecodeGeneralException(ex), My.Resources.SQLErrorCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' The splash screen is closed only on the two failure paths; the success path leaves
            ' it as it is.
            uiSplashScreen.CloseForm()
            Return False

        Catch ex As Exception
			MessageBox.Show(Helpers.ErrorDecoder.DecodeGeneralException(ex), My.Resources.ApplicationErrorCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
            uiSplashScreen.CloseForm()
            Return False

        End Try

	End Function

End Class
