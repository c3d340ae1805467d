' Keeps a bounded log of issued tag serial numbers in a local SQLite database, plus a six-byte
' file in the user's application-data folder holding the latest manufacture date and serial
' number. Open creates the database when its file is missing, opens it and caches the row count.
' Update writes the six-byte file, inserts the record, then deletes the oldest rows until the
' count is back at MaxStoreSize. A failed insert or delete closes the connection, recreates the
' database and reopens it. The nested StoreConnection turns each per-record operation into a call
' that logs exceptions and returns False instead of throwing.
Imports System.Data.SQLite
Imports System.IO
Imports NorthernApex
Imports NorthernApex.Logger
Imports NorthernApex.Utility

Public Class SerialNumberStore


    ''' <summary>
    ''' Path of the tag serial number store file
    ''' </summary>
    Private _LocalDbPath As String
    ''' <summary>
    ''' Copied from the local path in the constructor, so it holds the same text; Open passes it to
    ''' OpenDatabase, and CreateDatabase receives it as its connection string.
    ''' </summary>
    Private _RemoteDbPath As String

    ''' <summary>
    ''' Name of the six-byte last-value file kept under LastTagSNLogFilePath, not of the SQLite
    ''' store.
    ''' </summary>
    Private Const LocalFileName As String = "TagSNStore.db3"
    ''' <summary>
    ''' Upper bound on stored rows; for example, an insert that brings the count to 101 makes Update
    ''' delete one oldest row.
    ''' </summary>
    Private Const MaxStoreSize As Integer = 100

    ''' <summary>
    ''' One connection per store, reused by every method and by the close, recreate and reopen
    ''' recovery path.
    ''' </summary>
    Private _Connection As New StoreConnection()

    Public Sub New(LocalDbPath As String)

        ' Open checks this value with File.Exists and CreateDatabase takes its directory part, so
        ' callers pass the full path of the database file rather than a folder.
        Me._LocalDbPath = Path.Combine(LocalDbPath, "")
        Me._RemoteDbPath = "" & Me._LocalDbPath

    End Sub

    ''' <summary>
    ''' Shared by all instances and computed once, on first access to LastTagSNLogFilePath.
    ''' </summary>
    Private Shared _filePath As String = Nothing

    Protected Shared ReadOnly Property LastTagSNLogFilePath() As String
        Get
            If _filePath Is Nothing Then
                If _filePath Is Nothing Then
                    ' The assembly's company and product names become folder names, so characters
                    ' that are invalid in file names are removed; for example "A/B" becomes "AB".
                    Dim companyName As String = My.Application.Info.CompanyName
                    Dim productName As String = My.Application.Info.ProductName
                    Dim removeList As Char() = Path.GetInvalidFileNameChars()


                    For Each c As Char In removeList
                        companyName = companyName.Replace(c, "")
                        productName = productName.Replace(c, "")
                    Next

                    '' Build the location
                    _filePath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
                    ' Gives ApplicationData\company\product; callers append LocalFileName
                    ' themselves.
                    _filePath = Path.Combine(_filePath, companyName)
                    _filePath = Path.Combine(_filePath, productName)
                End If
            End If

            Return _filePath

        End Get
    End Property




    ''' <summary>
    ''' Order matters: the file is created only if missing, then opened, and the row count is read
    ''' only once the connection reports open.
    ''' </summary>
    Public Sub Open()
        ' If the database file is not present, create it
        If (Not _Connection.DatabaseExists(Me._LocalDbPath)) Then _Connection.CreateDatabase(Me._LocalDbPath, Me._RemoteDbPath)

        ' Open the database file
        _Connection.OpenDatabase(Me._RemoteDbPath)

        ' The SQL Server half keeps the issued serial numbers in the primary database.
        Dim sqlConnection As New SqlClient.SqlConnection(ConfigPaths.BuildPrimaryConnectionString())
        DBManager.TryOpenConnection(sqlConnection)
        mDBConnection = sqlConnection

        ' If the SQLite open did not succeed the cached count is 0, so Update's trim loop will not
        ' run on a stale value.
        If (_Connection.IsOpen) Then
            Me.RecordCount = _Connection.GetRecordCount()
        Else
            Me.RecordCount = 0
        End If

    End Sub

    ''' <summary>
    ''' Only the SQLite connection is closed; the SQL Server connection stored by Open is left as it
    ''' is.
    ''' </summary>
    Public Sub Close()
        _Connection.CloseDatabase()
    End Sub

    Public Sub Update(TagSN As TagSNLog)
        ' The last-value file is written before the insert, so it holds the newest serial even
        ' when the database insert fails; its result is not acted on.
        Dim isSaved As Boolean = Me.WriteLastTagSNLog(TagSN)
        Dim isDone As Boolean

        If (_Connection.InsertRecord(TagSN)) Then
            Me.RecordCount = _Connection.GetRecordCount()

            Dim tsnLog As TagSNLog = Nothing

            ' The count is re-read from the database on every pass, not taken from the decrement
            ' in DeleteTagSNLog. The loop ends once the store is back to 100 rows, or when no
            ' oldest record can be read.
            While (Me.RecordCount > MaxStoreSize)
                ' A failed read ends the loop, so it cannot spin when rows remain but none can be
                ' read; with 102 rows it makes two passes.
                isDone = Me.GetOldest(tsnLog)
                If (Not isDone) Then Exit While
                ' This call may itself recreate the database on failure, which is why the count is
                ' read again straight after.
                Me.DeleteTagSNLog(tsnLog.rowid)
                Me.RecordCount = _Connection.GetRecordCount()
            End While
        Else
            ' Recovery discards the store: CreateDatabase deletes and recreates the file, Open
            ' reopens it and recounts, and the insert is tried once more.
            Logger.Log(LogLevel.Error, "SQLiteCM.Insert{0} failed.", TagSN.SerialNumber.ToString())
            _Connection.CloseDatabase()
            isDone = _Connection.CreateDatabase(Me._LocalDbPath, Me._RemoteDbPath)
            Me.Open()
            isSaved = _Connection.InsertRecord(TagSN)
        End If
    End Sub



    ''' <summary>
    ''' TagSN is replaced only when a row is found; on False the caller's value is left untouched.
    ''' </summary>
    Public Function GetOldest(ByRef TagSN As TagSNLog) As Boolean
        Return _Connection.ReadOldestRecord(TagSN)
    End Function

    Public Sub DeleteTagSNLog(rowid As Long)

        ' DeleteRecordById returns True whenever no exception occurs, so this decrement can miss a
        ' row that did not exist; Update re-reads the real count anyway.
        If (_Connection.DeleteRecordById(rowid)) Then
            Me.RecordCount = Me.RecordCount - 1
        Else
            Logger.Log(LogLevel.Error, "Delete failed rowid={0}", rowid)
            _Connection.CloseDatabase()
            ' Same recreate-and-reopen recovery as Update, but with no retry of the delete, and
            ' all stored rows are lost.
            _Connection.CreateDatabase(Me._LocalDbPath, Me._RemoteDbPath)
            Me.Open()

        End If

    End Sub

    Public Function GetTagSNLogByMfrDate(MfrDate As Date, ByRef TagSN As TagSNLog) As Boolean
        ' The time of day is stripped so the lookup matches by day only.
        Return _Connection.GetRecordByMfrDate(MfrDate.Date, TagSN)
    End Function


    Private _SNStoreCount As Integer = 0
    ''' <summary>
    ''' A cached count, refreshed by Open and Update and decremented by DeleteTagSNLog.
    ''' </summary>
    Private Property RecordCount() As Integer
        Get
            Return _SNStoreCount
        End Get
        Set(value As Integer)
            _SNStoreCount = value
        End Set
    End Property

    Protected Function ReadLastTagSNLog(ByRef TagSN As TagSNLog) As Boolean

        Dim lastFilePath As String
        ' Set before any reading, so on a False return the caller gets today's date with serial 0.
        TagSN = New TagSNLog(DateTime.Now.Date, 0)
        lastFilePath = Path.Combine(LastTagSNLogFilePath(), LocalFileName)

        Try

            If (File.Exists(lastFilePath)) Then
                Dim contents As Byte()
                Dim contentReader As ByteReader
                Dim mfdYear As Int32
                Dim mfdMonth As Int32
                Dim mfdDay As Int32

                contents = File.ReadAllBytes(lastFilePath)
                contentReader = New ByteReader(contents)
                mfdYear = 2000
                mfdMonth = 1
                mfdDay = 1

                ' Reads in the order WriteLastTagSNLog writes: two bytes for the year, one each
                ' for month and day, then two for the serial.
                mfdYear = contentReader.GetUInt16()
                mfdMonth = contentReader.GetByte()
                mfdDay = contentReader.GetByte()

                ' The Date constructor throws for out-of-range parts, such as month 0, which sends
                ' control to the Catch.
                TagSN.MfrDate = New Date(mfdYear, mfdMonth, mfdDay)
                TagSN.SerialNumber = contentReader.GetUInt16()
                Return True

            End If

        Catch except As Exception
            ' A file that is short or holds an invalid date is removed, so the next write starts a
            ' fresh one and later reads do not fail again.
            File.Delete(lastFilePath)
        End Try
        Return False

    End Function

    Protected Function WriteLastTagSNLog(TagSN As TagSNLog) As Boolean

        Try

            ' High byte first; for example year 2000 (0x07D0) gives bytes 0x07 and 0xD0, and
            ' serial 300 (0x012C) gives 0x01 and 0x2C.
            lastFileContents(0) = CByte(TagSN.MfrDate.Year >> 8)
            lastFileContents(1) = CByte(TagSN.MfrDate.Year And &HFF)
            lastFileContents(2) = CByte(TagSN.MfrDate.Month And &HFF)
            lastFileContents(3) = CByte(TagSN.MfrDate.Day And &HFF)
            lastFileContents(4) = CByte(TagSN.SerialNumber >> 8)
            lastFileContents(5) = CByte(TagSN.SerialNumber And &HFF)

            ' Creating the folder first lets the first write succeed on a new machine; any I/O
            ' exception makes the function return False.
            Directory.CreateDirectory(LastTagSNLogFilePath())
            File.WriteAllBytes(Path.Combine(LastTagSNLogFilePath(), LocalFileName), lastFileContents)

            Return True

        Catch all As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' One shared six-byte buffer (indexes 0 to 5), filled again on every write by any instance.
    ''' </summary>
    Private Shared lastFileContents(5) As Byte

    ''' <summary>
    ''' Every record operation catches its own exceptions, logs the message and returns False, so
    ''' callers only ever see a Boolean.
    ''' </summary>
    Private NotInheritable Class StoreConnection
        Inherits SQLiteConnectionManager

        Private _databasePath As String

        Public Property DatabasePath As Object
            Get
                Return _databasePath
            End Get
            Set(value As Object)
                ' Stored as a string, so any value set goes through CStr.
                _databasePath = CStr(value)
            End Set
        End Property

        Public Function DatabaseExists(DatabasePath As String) As Boolean
            Return File.Exists(DatabasePath)
        End Function

        Public Function GetRecordCount() As Integer
            Return Me.GetTableRows("")
        End Function

        Public Function InsertRecord(TagSN As TagSNLog) As Boolean
            Try
                Dim sql As String = String.Format("", Westwind.Utilities.TimeUtils.ShortDateString(TagSN.MfrDate.Date, False), CStr(TagSN.SerialNumber))
                Me.ExecuteNonQuery(sql)
                ' True means only that no exception was raised; the number of rows affected is not
                ' checked.
                Return True
            Catch ex As Exception
                Logger.Log(LogLevel.Error, "", ex.Message)
                Return False
            End Try
        End Function

        Public Function UpdateRecord(TagSN As TagSNLog) As Boolean
            Try
                Dim sql As String = String.Format("", Westwind.Utilities.TimeUtils.ShortDateString(TagSN.MfrDate.Date, False), CStr(TagSN.SerialNumber))
                Dim rows As Integer = Me.ExecuteNonQuery(sql)
                Return True
            Catch ex As Exception
                Logger.Log(LogLevel.Error, "", ex.Message)
                Return False
            End Try
        End Function

        Public Function DeleteRecord(TagSN As TagSNLog) As Boolean
            Try
                Dim sql As String = String.Format("", CStr(TagSN.SerialNumber), Westwind.Utilities.TimeUtils.ShortDateString(TagSN.MfrDate.Date, False))
                Dim rows As Integer = Me.ExecuteNonQuery(sql)
                Return True
            Catch ex As Exception
                Logger.Log(LogLevel.Error, "", ex.Message)
                Return False
            End Try
        End Function

        Public Function ReadOldestRecord(ByRef TagSN As TagSNLog) As Boolean
            Try
                ' Only the first row returned is used; the Using block disposes the reader even on
                ' the early Return.
                Using reader As SQLiteDataReader = Me.ExecuteQuery("")
                    If reader IsNot Nothing Then
                        If reader.Read() Then
                            TagSN = New TagSNLog()
                            TagSN.rowid = Nz(reader(""), 0)
                            TagSN.MfrDate = Nz(reader(""), DateTime.MinValue)
                            ' CUShort throws for values outside 0 to 65535, which is caught,
                            ' logged and reported as False.
                            TagSN.SerialNumber = CUShort(Nz(reader(""), CUShort(0)))
                            Return True
                        End If
                    End If
                End Using
            Catch ex As Exception
                Logger.Log(LogLevel.Error, "", ex.Message)
            End Try
            Return False
        End Function

        Public Function GetRecordByMfrDate(MfrDate As Date, ByRef TagSN As TagSNLog) As Boolean
            Try
                Dim sql As String = String.Format("", Westwind.Utilities.TimeUtils.ShortDateString(MfrDate.Date, False))
                Using reader As SQLiteDataReader = Me.ExecuteQuery(sql)
                    If reader IsNot Nothing Then
                        ' Only the first matching row is returned, even when several rows share
                        ' the date.
                        If reader.Read() Then
                            TagSN = New TagSNLog()
                            TagSN.rowid = Nz(reader(""), 0)
                            TagSN.MfrDate = Nz(reader(""), DateTime.MinValue)
                            TagSN.SerialNumber = CUShort(Nz(reader(""), CUShort(0)))
                            Return True
                        End If
                    End If
                End Using
            Catch ex As Exception
                Logger.Log(LogLevel.Error, "", ex.Message)
            End Try
            Return False
        End Function

        Public Function DeleteRecordById(rowid As Long) As Boolean
            Try
                Dim sql As String = String.Format("", CStr(rowid))
                Dim rows As Integer = Me.ExecuteNonQuery(sql)
                ' True even when no row had this rowid, because the affected-row count is ignored.
                Return True
            Catch ex As Exception
                Logger.Log(LogLevel.Error, "", ex.Message)
                Return False
            End Try
        End Function

        Public Function CreateDatabase(DatabasePath As String, connectionString As String) As Boolean
            ' The connection is closed in the Finally block, so it is released whether creation
            ' succeeds or fails.
            Dim connection As New SQLiteConnection(connectionString)
            Try
                Dim folder As String = Path.GetDirectoryName(DatabasePath)
                If Not Directory.Exists(folder) Then
                    Dim info As DirectoryInfo = Directory.CreateDirectory(folder)
                End If
                ' Any existing file is deleted before a new one is created, so every call discards
                ' all stored records.
                File.Delete(Path.Combine(folder, ""))
                SQLiteConnection.CreateFile(Path.Combine(folder, ""))
                connection.Open()
                Dim command As SQLiteCommand = connection.CreateCommand()
                command.CommandText = ""
                Dim rows As Integer = command.ExecuteNonQuery()
                Return True
            Catch ex As Exception
                Logger.Log(LogLevel.Error, "", ex.Message)
                Return False
            Finally
                connection.Close()
            End Try
        End Function

    End Class

End Class
