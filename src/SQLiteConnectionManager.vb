' Holds one SQLite connection for derived classes, runs SQL text against it, and converts values
' both ways between .NET types and SQL literal text. OpenDatabase must succeed before any Execute
' call, since those methods use mSqlConnection directly. ExecuteNonQuery and
' ExecuteSingleItemQuery take mLockObject and log errors through LogException instead of throwing,
' returning 0 or Nothing. ExecuteCountQuery and GetTableRows build on ExecuteSingleItemQuery. The
' AsValueString overloads produce literal text that callers splice into command strings, and the
' Get*Value helpers turn reader values back into typed results with a caller-chosen default for
' nulls.
Imports System.Data.SQLite
Imports NorthernApex
Imports NorthernApex.Logger

Public MustInherit Class SQLiteConnectionManager
    ''' <summary>
    ''' Shared by ExecuteNonQuery and ExecuteSingleItemQuery, so that on one instance only one of
    ''' them uses the connection at a time.
    ''' </summary>
    Protected mLockObject As New Object
    ''' <summary>
    ''' Nothing until OpenDatabase succeeds, and Nothing again after CloseDatabase or a failed open.
    ''' </summary>
    Protected mSqlConnection As SQLiteConnection

    ''' <summary>
    ''' Holds a literal T between date and time, plus milliseconds; used by the two-argument Date
    ''' overload of AsValueString.
    ''' </summary>
    Public Const FULL_DATETIME_FORMAT As String = "yyyy-MM-ddTHH:mm:ss.fff"
    Public Const FULL_TIMESPAN_FORMAT As String = "HH\:mm\:ss\.fffffff"

#Region "Database Connection Methods"   ' --------------------------------------------------------------------------------------
    ''' <summary>
    ''' A failed OpenDatabase leaves the field Nothing, so this returns False without touching a
    ''' connection.
    ''' </summary>
    Public ReadOnly Property IsOpen() As Boolean
        Get
            If (mSqlConnection IsNot Nothing) Then
                Return (mSqlConnection.State = ConnectionState.Open)
            Else
                Return (False)
            End If
        End Get
    End Property
    ''' <summary>
    ''' Any connection already held is closed and dropped first, so a second call switches
    ''' databases. A failure is logged, not thrown, and leaves mSqlConnection Nothing, so callers
    ''' learn the outcome only through IsOpen.
    ''' </summary>
    Public Sub OpenDatabase(Connectionstring As String)
        If (mSqlConnection IsNot Nothing) Then
            mSqlConnection.Close()
            mSqlConnection = Nothing
        End If

        Try
            mSqlConnection = New SQLiteConnection(Connectionstring)
            mSqlConnection.Open()
        Catch ex As Exception
            mSqlConnection = Nothing
            LogException(ex, Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Does nothing when no connection is held, so repeated calls have no effect.
    ''' </summary>
    Public Sub CloseDatabase()
        If (mSqlConnection IsNot Nothing) Then
            mSqlConnection.Close()
            mSqlConnection = Nothing
        End If
    End Sub
#End Region

#Region "Execute Methods"   '-----------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Takes no lock and catches nothing, so exceptions reach the caller; the caller owns the
    ''' returned reader and must close it.
    ''' </summary>
    Public Function ExecuteQuery(CmdText As String) As SQLiteDataReader
        Dim Cmd As SQLiteCommand = mSqlConnection.CreateCommand
        Cmd.CommandText = CmdText
        Return (Cmd.ExecuteReader)
    End Function
    ''' <summary>
    ''' Returns the affected-row count from the last successful pass, or 0 if no pass succeeded. For
    ''' example, Busy on attempts 1 and 2 and success on attempt 3 returns attempt 3's count.
    ''' Retries follow each other at once, with no wait between them.
    ''' </summary>
    Public Function ExecuteNonQuery(CmdText As String) As Integer
        Dim Result As Integer = 0

        SyncLock (mLockObject)
            Dim RetryRequired As Boolean = False
            Dim RetryCount As Integer = 0

            ' RetryRequired is reset at the top of each pass, so only a Busy error on this pass
            ' can ask for another.
            Do
                RetryRequired = False
                Try
                    ' Counted before the command runs, so the first attempt is 1 and the check
                    ' RetryCount < 5 allows at most five runs.
                    RetryCount += 1
                    ' --- Create Command Object
                    Using Cmd As SQLiteCommand = mSqlConnection.CreateCommand
                        Cmd.CommandText = CmdText
                        Result = Cmd.ExecuteNonQuery
                    End Using
                Catch ex As SQLiteException
                    ' Only a busy database on attempts 1 to 4 asks for another pass; any other error,
                    ' or one on the fifth attempt, is logged instead.
                    If (ex.ResultCode = SQLiteErrorCode.Busy) And (RetryCount < 5) Then
                        LogWrite(LogLevel.Lvl_INF_INFO, "INFO ExecuteNonQuery: Database is locked, waiting to retry...")
                        RetryRequired = True
                    Else
                        LogException(ex, CmdText)
                    End If
                Catch ex As Exception
                    LogException(ex, CmdText)
                End Try
            Loop While (RetryRequired)
        End SyncLock

        Return (Result)
    End Function
    ''' <summary>
    ''' Returns the first column of the first row, or Nothing after a logged error; the caller
    ''' converts it.
    ''' </summary>
    Public Function ExecuteSingleItemQuery(CmdText As String) As Object
        Dim Result As Object = Nothing

        SyncLock (mLockObject)
            Try
                ' --- Create Command Object
                Using Cmd As SQLiteCommand = mSqlConnection.CreateCommand
                    Cmd.CommandText = CmdText
                    Result = Cmd.ExecuteScalar
                End Using
            Catch ex As Exception
                LogException(ex, CmdText)
            End Try
        End SyncLock

        Return (Result)
    End Function
    ''' <summary>
    ''' Returns -1 when the scalar is Nothing or CInt cannot convert it, for example a DBNull
    ''' result. It returns 0 only if the outer catch fires. A count that arrives as a Long of 42
    ''' converts to 42.
    ''' </summary>
    Public Function ExecuteCountQuery(CmdText As String) As Integer
        Dim Result As Integer = 0

        Try
            Dim CountValue As Object = ExecuteSingleItemQuery(CmdText)
            If (CountValue IsNot Nothing) Then
                Try
                    Result = CInt(CountValue)
                Catch ex As Exception
                    Result = -1
                End Try
            Else
                Result = -1
            End If
        Catch ex As Exception
            LogException(ex, CmdText)
        End Try

        Return (Result)
    End Function
    Public Function GetTableRows(TableName As String) As Integer
        ' The table name is joined into the SQL text exactly as given.
        Return ExecuteCountQuery("select count(*) from " & TableName)
    End Function
#End Region

#Region "Convert Methods"   '-----------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Cuts to MaxLength characters before doubling quotes, so a doubled quote is never split, but
    ''' the literal can end up longer than MaxLength. Example: O'Brien with MaxLength 3 becomes O'B
    ''' and then 'O''B'. Nothing or empty gives NULL when AllowNulls is set, otherwise ''.
    ''' </summary>
    Public Shared Function AsValueString(StrVal As String, MaxLength As Integer, AllowNulls As Boolean) As Object
        Dim result As String = "''"

        If (Not String.IsNullOrEmpty(StrVal)) Then
            If (StrVal.Length > MaxLength) Then
                StrVal = StrVal.Substring(0, MaxLength)
            End If
            StrVal = StrVal.Replace("'", "''")
            result = "'" & StrVal & "'"
        ElseIf (AllowNulls) Then
            result = "NULL"
        Else
            result = "''"
        End If

        Return (result)
    End Function
    Public Shared Function AsValueString(CharVal As Char, AllowNulls As Boolean) As String
        Dim result As String = "''"

        ' A Char compared with Nothing means Chr(0), so only that character takes the NULL or ''
        ' branch. A single quote character gives ''''.
        If (CharVal <> Nothing) Then
            result = "'" & CStr(CharVal).Replace("'", "''") & "'"
        ElseIf (AllowNulls) Then
            result = "NULL"
        Else
            result = "''"
        End If

        Return (result)
    End Function
    Public Shared Function AsValueString(BoolVal As Boolean) As String
        ' Booleans are written as the integers 1 or 0, which GetBooleanValue reads back as True or
        ' False.
        Return (CStr(IIf(BoolVal, 1, 0)))
    End Function
    Public Shared Function AsValueString(IntVal As Integer) As String
        Return (IntVal.ToString)
    End Function
    Public Shared Function AsValueString(ShortVal As Short) As String
        Return (ShortVal.ToString)
    End Function
    Public Shared Function AsValueString(LongVal As Long) As String
        Return (LongVal.ToString)
    End Function
    ''' <summary>
    ''' The invariant culture writes the decimal separator as a point, whatever the current culture.
    ''' </summary>
    Public Shared Function AsValueString(DblVal As Double) As String
        Return (DblVal.ToString(Globalization.CultureInfo.InvariantCulture))
    End Function
    Public Shared Function AsValueString(UShortVal As UInt16) As String
        Return (UShortVal.ToString)
    End Function
    Public Shared Function AsValueString(UIntVal As UInt32) As String
        Return (UIntVal.ToString)
    End Function
    Public Shared Function AsValueString(ULongVal As UInt64) As String
        Return (ULongVal.ToString)
    End Function
    Public Shared Function AsValueString(DateTimeVal As Date, AllowNull As Boolean) As String
        Return (AsValueString(DateTimeVal, FULL_DATETIME_FORMAT, AllowNull))
    End Function
    ''' <summary>
    ''' Nothing for a Date is DateTime.MinValue. With AllowNull that value becomes NULL; without it,
    ''' MinValue is formatted and quoted like any other date. The invariant culture keeps separators
    ''' the same under every current culture.
    ''' </summary>
    Public Shared Function AsValueString(DateTimeVal As Date, DateFmt As String, AllowNull As Boolean) As String
        Dim result As String

        If (AllowNull) AndAlso (DateTimeVal = Nothing) Then
            result = "NULL"
        Else
            result = "'" & DateTimeVal.ToString(DateFmt, Globalization.CultureInfo.InvariantCulture) & "'"
        End If

        Return (result)
    End Function
#End Region

#Region "GetValue Methods"   '-----------------------------------------------------------------------------------------------
    ''' <summary>
    ''' A database null or Nothing gives NULLValue; any other value is returned as it is.
    ''' </summary>
    Public Shared Function Nz(Item As Object, NULLValue As Object) As Object
        Return If(Item Is Nothing OrElse TypeOf Item Is DBNull, NULLValue, Item)
    End Function
    ''' <summary>
    ''' A NULLValue default is returned untrimmed; trimming applies only to converted values.
    ''' </summary>
    Public Shared Function GetStringValue(Item As Object, NULLValue As String, TrimValue As Boolean) As Object
        Dim result As Object

        ' Nothing and a database null (DBNull.Value) select the default.
        If (Item Is Nothing) OrElse (TypeOf Item Is DBNull) Then
            result = NULLValue
        ElseIf (TrimValue) Then
            result = CStr(Item).Trim
        Else
            result = CStr(Item)
        End If

        Return (result)
    End Function
    ''' <summary>
    ''' CShort throws OverflowException for values outside the Int16 range; the result is then
    ''' widened to Integer.
    ''' </summary>
    Public Shared Function GetShortValue(Item As Object, NULLValue As Int16) As Integer
        Dim result As Integer

        If (Item Is Nothing) OrElse (TypeOf Item Is DBNull) Then
            result = NULLValue
        Else
            result = CShort(Item)
        End If

        Return (result)
    End Function
    Public Shared Function GetIntegerValue(Item As Object, NULLValue As Integer) As Integer
        Dim result As Integer

        If (Item Is Nothing) OrElse (TypeOf Item Is DBNull) Then
            result = NULLValue
        Else
            ' CInt rounds fractional values to the nearest even integer and throws on overflow;
            ' strings are parsed.
            result = CInt(Item)
        End If

        Return (result)
    End Function
    Public Shared Function GetLongValue(Item As Object, NULLValue As Long) As Long
        Dim result As Long

        If (Item Is Nothing) OrElse (TypeOf Item Is DBNull) Then
            result = NULLValue
        Else
            ' Text such as a count or an id string is parsed by CLng; values out of range for Long
            ' throw.
            result = CLng(Item)
        End If

        Return (result)
    End Function
    Public Shared Function GetUShortValue(Item As Object, NULLValue As UInt16) As Integer
        Dim result As Integer

        If (Item Is Nothing) OrElse (TypeOf Item Is DBNull) Then
            result = NULLValue
        Else
            ' Negative values or values above 65535 throw OverflowException before widening to
            ' Integer.
            result = CUShort(Item)
        End If

        Return (result)
    End Function
    Public Shared Function GetUIntegerValue(Item As Object, NULLValue As UInt32) As UInt32
        Dim result As UInt32

        If (Item Is Nothing) OrElse (TypeOf Item Is DBNull) Then
            result = NULLValue
        Else
            ' Negative values throw OverflowException, since UInt32 has no sign.
            result = CUInt(Item)
        End If

        Return (result)
    End Function
    Public Shared Function GetULongValue(Item As Object, NULLValue As UInt64) As UInt64
        Dim result As UInt64

        If (Item Is Nothing) OrElse (TypeOf Item Is DBNull) Then
            result = NULLValue
        Else
            result = CULng(Item)
        End If

        Return (result)
    End Function
    Public Shared Function GetDoubleValue(Item As Object, NULLValue As Double) As Double
        Dim result As Double

        If (Item Is Nothing) OrElse (TypeOf Item Is DBNull) Then
            result = NULLValue
        Else
            ' CDbl parses strings using the current culture's decimal separator, unlike
            ' AsValueString(Double), which writes with the invariant culture.
            result = CDbl(Item)
        End If

        Return (result)
    End Function
    Public Shared Function GetDateTimeValue(Item As Object, NULLValue As Date) As Date
        Dim result As Date

        If (Item Is Nothing) OrElse (TypeOf Item Is DBNull) Then
            result = NULLValue
        Else
            ' Strings are parsed by CDate with the current culture's rules, so text written in
            ' FULL_DATETIME_FORMAT is read back through that parser.
            result = CDate(Item)
        End If

        Return (result)
    End Function
    Public Shared Function GetBooleanValue(Item As Object, NULLValue As Boolean) As Boolean
        Dim result As Boolean

        If (Item Is Nothing) OrElse (TypeOf Item Is DBNull) Then
            result = NULLValue
        Else
            ' Any nonzero number gives True and zero gives False; the strings True and False also
            ' convert.
            result = CBool(Item)
        End If

        Return (result)
    End Function
#End Region

    ''' <summary>
    ''' For a SQLiteException, logs the message and ErrorCode, adds Source when present, then logs
    ''' the command text if it is not empty. OpenDatabase passes Nothing, so no command line is
    ''' written there. Any other exception is logged whole as a single error line.
    ''' </summary>
    Public Sub LogException(Ex As Exception, CmdText As String)
        If (TypeOf (Ex) Is SQLiteException) Then
            Dim DataBaseEx As SQLiteException = CType(Ex, SQLiteException)

            If (DataBaseEx.Source Is Nothing) Then
                LogWrite(LogLevel.Lvl_ERR_ERROR, "ERROR [Database - {1}]: {0}", DataBaseEx.Message, DataBaseEx.ErrorCode)
            Else
                LogWrite(LogLevel.Lvl_ERR_ERROR, "ERROR [Database - {2} in {1}]: {0}", DataBaseEx.Message, DataBaseEx.Source, DataBaseEx.ErrorCode)
            End If
            If (Not String.IsNullOrEmpty(CmdText)) Then
                LogWrite(LogLevel.Lvl_ERR_ERROR, "Command String: {0}", CmdText)
            End If
        Else
            ' The exception object itself is the format argument, so its full text, including the
            ' stack trace, is written.
            LogWrite(LogLevel.Lvl_ERR_ERROR, "ERROR: {0}", Ex)
        End If
    End Sub
End Class
