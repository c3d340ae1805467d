''' <summary>
''' Texts of the password dialogs in the options form.
''' </summary>
Friend Module Messages
    ''' <summary>
    ''' Const values are copied into each place that uses them at compile time, so a changed text
    ''' takes effect only after those callers are rebuilt.
    ''' </summary>
    Public Const ChangePassword_Title As String = "Change Password"
    Public Const PasswordMismatch_Body As String = "The new password and its confirmation do not match."
    Public Const PasswordIncorrect_Body As String = "The current password is not correct."
    Public Const PasswordNotSaved_Body As String = "The new password could not be saved."
End Module

''' <summary>
''' Texts of the options form's setting checks.
''' </summary>
Friend Module strings
    Public Const options__invalidSetting As String = "Invalid Setting"
    Public Const options__confirmSettings As String = "Confirm Settings"
    Public Const options__cannotConnectApplication As String = "The application database cannot be reached."
    Public Const options__cannotConnectDatabase As String = "The database cannot be used."
    Public Const options__rfidPrinterMissing As String = "No RFID device is set."
    Public Const options__widgetPrinterMissing As String = "No label device is set."
    Public Const options__settingsNotSaved As String = "The settings could not be saved."
    ''' <summary>
    ''' A single message covers three fields, so its text names all three rather than the field that
    ''' failed.
    ''' </summary>
    Public Const options__readerSettingNotNumber As String = "The reader's power, timeout and port must be numbers."
    Public Const options__statusApplicationDatabase As String = "Check the application database."
    Public Const options__statusInvalidSetting As String = "Check the settings."
    Public Const options__statusWidgetPrinter As String = "Check the label device."
    ''' <summary>
    ''' The texts ending in "Continue anyway?" and "Keep the new one?" are yes/no questions. The
    ''' other texts are plain statements.
    ''' </summary>
    Public Const options__primaryServerMissing As String = "No GalaxyTrack server is set. Continue anyway?"
    Public Const options__primaryDatabaseMissing As String = "No GalaxyTrack database is set. Continue anyway?"
    ''' <summary>
    ''' The user-name and password texts are worded for a SQL login. There is one pair for
    ''' GalaxyTrack and a matching pair for Banjo.
    ''' </summary>
    Public Const options__primaryUserMissing As String = "The GalaxyTrack SQL login needs a user name."
    Public Const options__primaryPasswordMissing As String = "The GalaxyTrack SQL login needs a password."
    Public Const options__primaryConnectionChanged As String = "The GalaxyTrack connection has changed. Keep the new one?"
    Public Const options__secondaryServerMissing As String = "No Banjo server is set. Continue anyway?"
    Public Const options__secondaryDatabaseMissing As String = "No Banjo database is set. Continue anyway?"
    Public Const options__secondaryUserMissing As String = "The Banjo SQL login needs a user name."
    Public Const options__secondaryPasswordMissing As String = "The Banjo SQL login needs a password."
    Public Const options__secondaryConnectionChanged As String = "The Banjo connection has changed. Keep the new one?"
End Module
