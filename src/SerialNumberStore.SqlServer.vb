' Records and looks up tag serial numbers in a SQL Server table named SerialNumberLog, through a
' connection that the class holds. StoreNewSN inserts one manufacture date and serial number.
' GetLastSN reads the highest serial number stored for dates after a given day. Both methods join
' the open transaction when mTransactionOpen is set, and both need mDBConnection set to an open
' SqlConnection before they are called.
Imports System.Data.SqlClient

''' <summary>
''' Base Class to represent a Storage mechanism for Serial Numbers
''' </summary>
''' <remarks>This base class relies upon a connection to a Microsoft SQL Server database</remarks>
Partial Public Class SerialNumberStore
    ''' <summary>
    ''' Must be a SqlConnection, because both methods cast it. The cast runs outside their Try
    ''' blocks, so any other provider throws instead of returning False.
    ''' </summary>
    Protected mDBConnection As IDbConnection
    Protected mTransactionOpen As Boolean
    Protected mTransaction As IDbTransaction
    ''' <summary>
    ''' Stores a New (charged) Tag's Serial Number Identifer in the Batch
    ''' </summary>
    ''' <remarks>mDBConnection.Open must have already been called</remarks>
    Friend Overridable Function StoreNewSN(ByVal NewSN As TagSNLog) As Boolean
        If (mDBConnection Is Nothing) Then
            Throw New Exception("No database connection configured")
        End If

        ' The year is padded to four digits and the month and day to two, so day 7 of month 3 ends
        ' in "0307". This yyyymmdd text is what SQL Server convert style 112 expects, and any time
        ' of day is dropped.
        Dim dateString As String = NewSN.MfrDate.Year.ToString("0000") & NewSN.MfrDate.Month.ToString("00") & NewSN.MfrDate.Day.ToString("00")
        Dim cmdText As String = "insert into SerialNumberLog (MfrDate, SerialNumber) values (Convert(DateTime, @MfrDate, 112), @SerialNumber)"
        Dim insertCmd As IDbCommand = CType(mDBConnection, SqlConnection).CreateCommand()
        insertCmd.CommandText = cmdText
        insertCmd.CommandType = System.Data.CommandType.Text
        Dim dateParam As IDbDataParameter = insertCmd.CreateParameter()
        dateParam.ParameterName = "@MfrDate"
        dateParam.Value = dateString
        insertCmd.Parameters.Add(dateParam)
        Dim snParam As IDbDataParameter = insertCmd.CreateParameter()
        snParam.ParameterName = "@SerialNumber"
        snParam.Value = Convert.ToInt32(NewSN.SerialNumber)
        insertCmd.Parameters.Add(snParam)
        Dim rowsAffected As Integer
        Try
            If mTransactionOpen Then
                insertCmd.Transaction = mTransaction
            End If
            ' Any failure while executing, such as a constraint violation or a broken connection,
            ' becomes a False result rather than an exception.
            rowsAffected = insertCmd.ExecuteNonQuery
        Catch
            Return False
        End Try

        ' True only when exactly one row was inserted.
        Return (1 = rowsAffected)
    End Function
    Friend Overridable Function GetLastSN(ByVal CompWithThisDate As Date, ByRef LastSN As TagSNLog) As Boolean
        If (mDBConnection Is Nothing) Then
            Throw New Exception("No database connection configured")
        End If

        Dim dateString As String = CompWithThisDate.Year.ToString("0000") & CompWithThisDate.Month.ToString("00") & CompWithThisDate.Day.ToString("00")
        ' The comparison is strictly greater-than, so rows dated on the given day itself are not
        ' counted.
        Dim cmdText As String = "select max(SerialNumber) SerialNumber from SerialNumberLog where MfrDate > Convert(DateTime, @MfrDate, 112)"
        Dim selectCmd As IDbCommand = CType(mDBConnection, SqlConnection).CreateCommand()
        selectCmd.CommandText = cmdText
        selectCmd.CommandType = System.Data.CommandType.Text
        Dim dateParam As IDbDataParameter = selectCmd.CreateParameter()
        dateParam.ParameterName = "@MfrDate"
        dateParam.Value = dateString
        selectCmd.Parameters.Add(dateParam)
        Dim rdr As IDataReader
        Try
            If mTransactionOpen And Not (mTransaction Is Nothing) Then
                selectCmd.Transaction = mTransaction
            End If
            rdr = selectCmd.ExecuteReader
        Catch
            Return False
        End Try
        ' LastSN is changed only when a row with a serial number is read; max() of no rows is NULL.
        If rdr.Read AndAlso Not rdr.IsDBNull(rdr.GetOrdinal("SerialNumber")) Then
            Dim values(rdr.FieldCount - 1) As Object
            rdr.GetValues(values)

            ' The serial number is read back by name from the copied row values and wrapped in a
            ' new TagSNLog.
            LastSN = New TagSNLog(values(rdr.GetOrdinal("SerialNumber")))
        End If
        rdr.Close()
        ' LastSN is ByRef. If no row was found and the caller passed in a non-null value, that
        ' value is kept and the result is still True.
        Return (LastSN IsNot Nothing)
    End Function

End Class
