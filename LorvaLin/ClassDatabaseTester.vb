' Probes a SQL Server database through stored procedures to confirm it can be reached, and reports
' what each probe finds. TestConnect2 fills a DataSet from sp_Testconnect, and TestConnect reads a
' single scalar from sp_TestConnect. The two Check_Database_OK methods run
' sp_GetDatabaseVersionInfo and turn the outcome into an integer code, one over SqlClient and one
' over ODBC. All methods are Shared and keep no state between calls. Each call creates and
' releases its own connection objects. Failures become VB Err.Raise errors that carry the original
' message, so callers see a numbered error rather than the ADO.NET exception type.
Imports System
Imports System.Data
Imports System.Data.Odbc
Imports System.Data.SqlClient

Public Class ClassDatabaseTester

    ''' <summary>
    ''' Runs sp_Testconnect with a 60-second timeout and returns its rows in a table named
    ''' TestConnectResults, with a computed RetVal column appended.
    ''' </summary>
    Public Shared Function TestConnect2(ByVal conn As String) As System.Data.DataSet
        Dim dataCmd As SqlDataAdapter
        Dim ds As New DataSet
        Dim strMessage As String
        Try
            ' Because the adapter is given a connection string, it builds its own connection and
            ' opens and closes it inside Fill, so there is no explicit Open or Close here.
            dataCmd = New SqlDataAdapter("sp_Testconnect", conn)

            ' Set the Command Type property of your DataAdapter 
            ' to indicate that you are connecting to a Stored Procedure
            dataCmd.SelectCommand.CommandType = CommandType.StoredProcedure
            dataCmd.SelectCommand.CommandTimeout = 60
            ' Fill names the first result set TestConnectResults, which the next step looks up.
            ' RetVal is an expression column evaluated from a column called Output. If the result
            ' set has no such column, Columns.Add throws and the Catch below runs.
            dataCmd.Fill(ds, "TestConnectResults")

            ' Add the Output parameter to the DataTabe dc as the 
            ' recordcount
            ds.Tables("TestConnectResults").Columns.Add( _
                "RetVal", GetType(Integer), "Output")

            Return ds

        Catch ex As Exception
            strMessage = ex.Message
            ' Err.Raise throws, so nothing is returned on this path. The fixed number &H80040026
            ' replaces the exception type while the message text is kept, and the Finally block
            ' still runs.
            Err.Raise(&H80040026, , strMessage)
        Finally
            ' This runs on both the success and the error path. dataCmd is Nothing only when the
            ' adapter constructor itself threw.
            If Not dataCmd Is Nothing Then
                dataCmd.Dispose()
                ds.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Opens a connection explicitly and returns the first column of the first row produced by
    ''' sp_TestConnect. It returns Nothing when the procedure yields no rows.
    ''' </summary>
    Public Shared Function TestConnect(ByVal conn As String) As Object
        Dim sqlConn As SqlConnection = New SqlConnection(conn)
        Dim sqlCmd As SqlCommand = New SqlCommand
        Dim RetVal
        Dim strMessage As String

        Try
            sqlCmd.CommandText = "sp_TestConnect"
            sqlCmd.CommandType = CommandType.StoredProcedure
            sqlCmd.CommandTimeout = 60 ' seconds
            sqlCmd.Connection = sqlConn

            ' Open the Connection.
            sqlConn.Open()
            ' execute the SQL and get a result
            RetVal = sqlCmd.ExecuteScalar()
            ' Closing here releases the connection on success. Dispose in the Finally block covers
            ' the paths where Open or the query throws.
            sqlConn.Close()

            Return RetVal
        Catch ex As Exception
            strMessage = ex.Message
            Err.Raise(&H80040026, , strMessage)

        Finally
            If Not sqlConn Is Nothing Then
                sqlConn.Dispose()
                sqlCmd.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Returns 1 when sp_GetDatabaseVersionInfo yields at least one row, -2 when no reader comes
    ''' back, and -1 when the reader has no rows. Any exception is re-raised as error &amp;H8004002C
    ''' instead of being returned as a code.
    ''' </summary>
    Public Shared Function Check_Database_OK(ByVal glbConnection As String) As Integer
        Dim olecmd As SqlCommand
        Dim oleconn As SqlConnection
        Dim dataReader As SqlDataReader

        Dim strMessage As String
        Dim returnVal As Integer
        returnVal = -1

        Try
            oleconn = New SqlConnection(glbConnection)
            olecmd = New SqlCommand("sp_GetDatabaseVersionInfo", oleconn)
            olecmd.CommandType = CommandType.StoredProcedure
            olecmd.CommandTimeout = 60 ' seconds
            oleconn.Open()

            dataReader = olecmd.ExecuteReader()
            If dataReader Is Nothing Then
                returnVal = -2
            Else
                Dim ColNum As Integer = dataReader.FieldCount
                Dim RecsAffected As Integer = dataReader.RecordsAffected
                Dim hasrows As Boolean = dataReader.HasRows

                ' Only the first row is read. Both columns are looked up by name, so a result set
                ' without ScriptVersion or SetupVersion throws and goes to the error path instead
                ' of returning 1.
                If dataReader.Read() Then
                    Dim ScriptVersion As String = dataReader.Item("ScriptVersion").ToString
                    Dim SetupVersion As String = dataReader.Item("SetupVersion").ToString
                    returnVal = 1
                End If
            End If
        Catch ex As Exception
            strMessage = ex.Message
            Err.Raise(&H8004002C, , strMessage)
        Finally
            ' Each object is tested for Nothing because the exception may come before it is
            ' assigned. For example, a malformed connection string makes New SqlConnection throw,
            ' leaving oleconn, olecmd and dataReader unset.
            If Not oleconn Is Nothing AndAlso oleconn.State = ConnectionState.Open Then
                oleconn.Close()
            End If
            If Not oleconn Is Nothing Then
                oleconn.Dispose()
            End If
            If Not oleconn Is Nothing Then
                oleconn = Nothing
            End If
            If Not olecmd Is Nothing Then
                olecmd.Dispose()
            End If
            If Not olecmd Is Nothing Then
                olecmd = Nothing
            End If

            If Not dataReader Is Nothing Then
                If Not dataReader.IsClosed Then
                    dataReader.Close()
                End If
                dataReader = Nothing
            End If
        End Try

        ' This is reached only when nothing was raised, since Err.Raise in the Catch leaves the
        ' function.
        Check_Database_OK = returnVal

    End Function

    ''' <summary>
    ''' Performs the same probe with the same return codes as Check_Database_OK, but over an ODBC
    ''' connection whose connection string is built inside the method.
    ''' </summary>
    Public Shared Function Check_Database_OK_ODBC(ByVal StrConnection As String) As Integer
        Dim olecmd As OdbcCommand
        Dim oleconn As OdbcConnection
        Dim dataReader As OdbcDataReader

        Dim strMessage As String
        Dim returnVal As Integer
        returnVal = -1

        Try
            oleconn = New OdbcConnection("DSN=PC7810;UID=TornezoApp;PWD=YOUR_PASSWORD;")
            olecmd = New OdbcCommand("sp_GetDatabaseVersionInfo", oleconn)
            olecmd.CommandType = CommandType.StoredProcedure
            olecmd.CommandTimeout = 60 ' seconds
            oleconn.Open()

            dataReader = olecmd.ExecuteReader()
            If dataReader Is Nothing Then
                returnVal = -2
            Else
                Dim ColNum As Integer = dataReader.FieldCount
                Dim RecsAffected As Integer = dataReader.RecordsAffected
                Dim hasrows As Boolean = dataReader.HasRows

                If dataReader.Read() Then
                    Dim ScriptVersion As String = dataReader.Item("ScriptVersion").ToString
                    Dim SetupVersion As String = dataReader.Item("SetupVersion").ToString
                    returnVal = 1
                End If
            End If
        Catch ex As Exception
            strMessage = ex.Message
            Err.Raise(&H8004002C, , strMessage)
        Finally
            If oleconn.State = ConnectionState.Open Then
                oleconn.Close()
            End If
            If Not oleconn Is Nothing Then
                oleconn.Dispose()
            End If
            If Not oleconn Is Nothing Then
                oleconn = Nothing
            End If
            If Not olecmd Is Nothing Then
                olecmd.Dispose()
            End If
            If Not olecmd Is Nothing Then
                olecmd = Nothing
            End If

            If Not dataReader Is Nothing Then
                If Not dataReader.IsClosed Then
                    dataReader.Close()
                End If
                dataReader = Nothing
            End If
        End Try

        Check_Database_OK_ODBC = returnVal

    End Function


End Class
