' Wraps ADO.NET calls to SQL Server: it builds connection strings, runs non-query, scalar and fill
' commands, formats values as SQL literals, inspects filled DataSets and builds SqlParameters. One
' shared ReaderWriterLock is taken in writer mode by every overload that receives an SqlConnection
' or SqlCommand, so those calls run one at a time across the process, reads included. Overloads
' given a connection open it only if it is closed and always close it afterwards, even if the
' caller passed it in already open. Overloads given a connection string open and dispose their own
' connection and take no lock.
Option Compare Text

Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Threading

Namespace Database

#Region " SQLDataAccess "
    ''' <summary>
    ''' All members are Shared, so the class is used without an instance and the lock below is
    ''' common to every caller.
    ''' </summary>
    Public Class SQLDataAccess

#Region "Methods"

        ''' <summary>
        ''' Writer mode is the only mode used, so a locked Execute, GetDS, GetDT or GetScalar call
        ''' waits for any other locked call to finish.
        ''' </summary>
        Private Shared rwl As ReaderWriterLock = New ReaderWriterLock()
        ''' <summary>
        ''' Timeout in milliseconds for AcquireWriterLock; if the lock is not granted within one
        ''' second, the acquire throws and the statement never runs.
        ''' </summary>
        Private Shared rwlTimeout As Integer = 1000

#Region "Get Connection"
        ''' <summary>
        ''' Uses Windows authentication and sets no Initial Catalog, so the login's default database
        ''' applies.
        ''' </summary>
        Public Overloads Shared Function GetConnection(ByVal Server As String) As SqlConnection
            Return GetConnection(Server, "", "", "", True)
        End Function
        Public Overloads Shared Function GetConnection(ByVal Server As String, ByVal IntegratedSecurity As Boolean) As SqlConnection
            Return GetConnection(Server, "", "", "", IntegratedSecurity)
        End Function
        Public Overloads Shared Function GetConnection(ByVal Server As String, ByVal Database As String) As SqlConnection
            Return GetConnection(Server, Database, "", "", True)
        End Function
        Public Overloads Shared Function GetConnection(ByVal Server As String, ByVal Database As String, ByVal IntegratedSecurity As Boolean) As SqlConnection
            Return GetConnection(Server, Database, "", "", IntegratedSecurity)
        End Function
        ''' <summary>
        ''' An empty UserName selects integrated security; under VB string comparison Nothing also
        ''' equals "", so Nothing does the same.
        ''' </summary>
        Public Overloads Shared Function GetConnection(ByVal Server As String, ByVal Database As String, ByVal UserName As String, ByVal Password As String) As SqlConnection
            If UserName = "" Then
                Return GetConnection(Server, Database, UserName, Password, True)
            Else
                Return GetConnection(Server, Database, UserName, Password, False)
            End If
        End Function
        ''' <summary>
        ''' Builds the connection string without opening the connection. For example, ("srv", "db",
        ''' "", "", True) gives "Data Source=srv;Initial Catalog=db;Application Name=&lt;assembly
        ''' name&gt;;Integrated Security=SSPI;".
        ''' </summary>
        Public Overloads Shared Function GetConnection(ByVal Server As String, ByVal Database As String, ByVal UserName As String, ByVal Password As String, ByVal IntegratedSecurity As Boolean) As SqlConnection
            Dim sb As New System.Text.StringBuilder
            sb.Append(String.Format("Data Source={0};", Server))
            ' Initial Catalog is left out for an empty or Nothing Database, since VB treats
            ' Nothing as equal to String.Empty here.
            If Database <> String.Empty Then
                sb.Append(String.Format("Initial Catalog={0};", Database))
            End If
            ' The running assembly's name is sent as Application Name, so server-side monitoring
            ' shows which program opened the session.
            sb.Append(String.Format("Application Name={0};", My.Application.Info.AssemblyName))
            If IntegratedSecurity Then
                sb.Append("Integrated Security=SSPI;")
            Else
                ' When integrated security is off, user and password go into the string as given,
                ' with no quoting.
                sb.Append(String.Format("User ID={0};Password={1};", UserName, Password))
            End If
            Return New SqlConnection(sb.ToString)
        End Function
#End Region

#Region "Execute"
        ''' <summary>
        ''' Returns ExecuteNonQuery's affected-row count, which is -1 for statements that affect no
        ''' rows.
        ''' </summary>
        Public Overloads Shared Function Execute(ByVal CN As SqlConnection, ByVal sqlString As String) As Integer
            Dim result As Integer
            Dim SqlCmd As SqlCommand = New SqlCommand(sqlString, CN)

            Try
                ' The acquire sits outside the Try whose Finally releases the lock, so
                ' ReleaseWriterLock runs only after the lock was actually obtained.
                rwl.AcquireWriterLock(rwlTimeout)

                Try
                    If (CN.State = ConnectionState.Closed) Then CN.Open()

                    Try
                        result = SqlCmd.ExecuteNonQuery()
                    Catch ex As Exception
                        Throw ex
                    Finally
                        ' The connection is closed whether the statement succeeds or throws, so
                        ' the caller gets it back closed.
                        CN.Close()
                    End Try
                Catch ex As Exception
                    Throw ex
                Finally
                    rwl.ReleaseWriterLock()
                End Try

            Catch ex As Exception
                Throw ex
            End Try

            Return result
        End Function
        ''' <summary>
        ''' Owns its connection from start to end: the connection is opened here and then closed and
        ''' disposed in Finally, so no locking is needed.
        ''' </summary>
        Public Overloads Shared Function Execute(ByVal ConnectionStr As String, ByVal sqlString As String) As Integer
            Dim result As Integer
            Dim CN As SqlConnection = New SqlConnection(ConnectionStr)
            Dim SqlCmd As SqlCommand = New SqlCommand(sqlString, CN)

            Try
                CN.Open()

                Try
                    result = SqlCmd.ExecuteNonQuery()
                Catch ex As Exception
                    Throw ex
                Finally
                    CN.Close()
                    CN.Dispose()
                End Try
            Catch ex As Exception
                Throw ex
            End Try

            Return result
        End Function
        ''' <summary>
        ''' Rebinds the caller's command to CN before running it, replacing any connection the
        ''' command already had.
        ''' </summary>
        Public Overloads Shared Function Execute(ByVal CN As SqlConnection, ByVal sqlCommand As SqlCommand) As Integer
            Dim result As Integer

            Try
                rwl.AcquireWriterLock(rwlTimeout)

                Try
                    If (CN.State = ConnectionState.Closed) Then _
                    CN.Open()

                    Try
                        sqlCommand.Connection = CN
                        result = sqlCommand.ExecuteNonQuery()

                    Catch ex As Exception
                        Throw ex
                    Finally
                        CN.Close()
                    End Try

                Catch ex As Exception
                    Throw ex
                Finally
                    rwl.ReleaseWriterLock()
                End Try

            Catch ex As Exception
                Throw ex
            End Try

            Return result
        End Function
        ''' <summary>
        ''' Never opens or closes anything, so the command's connection must already be open; only
        ''' the lock is managed here.
        ''' </summary>
        Public Overloads Shared Function Execute(ByVal sqlCommand As SqlCommand) As Integer
            Dim result As Integer

            Try
                rwl.AcquireWriterLock(rwlTimeout)

                Try
                    Try
                        result = sqlCommand.ExecuteNonQuery()
                    Catch ex As Exception
                        Throw ex
                    End Try
                Catch ex As Exception
                    Throw ex
                Finally
                    rwl.ReleaseWriterLock()
                End Try
            Catch ex As Exception
                Throw ex
            End Try

            Return result
        End Function
#End Region

#Region "Get Dataset"
        ''' <summary>
        ''' Fill adds one DataTable per result set returned by the batch, named Table, Table1 and so
        ''' on.
        ''' </summary>
        Public Overloads Shared Function GetDS(ByVal CN As SqlConnection, ByVal sqlString As String) As DataSet
            Dim result As DataSet
            Dim Adapter As SqlDataAdapter = New SqlDataAdapter(sqlString, CN)
            result = New DataSet

            Try
                rwl.AcquireWriterLock(rwlTimeout)

                Try
                    If (CN.State = ConnectionState.Closed) Then CN.Open()

                    Try
                        Adapter.Fill(result)
                    Catch ex As Exception
                        Throw ex
                    Finally
                        CN.Close()
                    End Try
                Catch ex As Exception
                    Throw ex
                Finally
                    rwl.ReleaseWriterLock()
                End Try

            Catch ex As Exception
                Throw ex
            End Try

            Return result
        End Function
        Public Overloads Shared Function GetDS(ByVal CN As SqlConnection, ByVal sqlCommand As SqlCommand) As DataSet
            Dim result As New DataSet

            Try
                rwl.AcquireWriterLock(rwlTimeout)

                Try

                    ' The connection is opened before the adapter is built; the later Close in
                    ' Finally returns it to the closed state.
                    If (CN.State = ConnectionState.Closed) Then _
                    CN.Open()
                    

                    sqlCommand.Connection = CN
                    Dim Adapter As SqlDataAdapter = New SqlDataAdapter(sqlCommand)

                    Try
                        Adapter.Fill(result)
                    Catch ex As Exception
                        Throw ex
                    Finally
                        CN.Close()
                    End Try

                Catch ex As Exception
                    Throw ex
                Finally
                    rwl.ReleaseWriterLock()
                End Try
            Catch ex As Exception
                Throw ex
            End Try

            Return result
        End Function
        ''' <summary>
        ''' Relies on SqlDataAdapter.Fill, which opens a closed connection itself and closes it
        ''' again, so the command only needs a connection assigned.
        ''' </summary>
        Public Overloads Shared Function GetDS(ByVal sqlCommand As SqlCommand) As DataSet
            Dim result As New DataSet

            Try
                rwl.AcquireWriterLock(rwlTimeout)

                Try
                    Dim Adapter As SqlDataAdapter = New SqlDataAdapter(sqlCommand)
                    Try
                        Adapter.Fill(result)
                    Catch ex As Exception
                        Throw ex
                    End Try

                Catch ex As Exception
                    Throw ex
                Finally
                    rwl.ReleaseWriterLock()
                End Try

            Catch ex As Exception
                Throw ex
            End Try

            Return result
        End Function
        ''' <summary>
        ''' Same flow as the connection-string Execute: a private connection, no lock, and disposal
        ''' in Finally.
        ''' </summary>
        Public Overloads Shared Function GetDS(ByVal ConnectionStr As String, ByVal sqlString As String) As DataSet
            Dim CN As SqlConnection = New SqlConnection(ConnectionStr)
            Dim result As DataSet
            Dim Adapter As SqlDataAdapter = New SqlDataAdapter(sqlString, CN)
            result = New DataSet

            Try
                CN.Open()

                Try
                    Adapter.Fill(result)
                Catch ex As Exception
                    Throw ex
                Finally
                    CN.Close()
                    CN.Dispose()
                End Try

            Catch ex As Exception
                Throw ex
            End Try

            Return result
        End Function
#End Region

#Region "Get Datatable"

        ''' <summary>
        ''' Callers get an Obsolete compiler warning. Filling a DataTable keeps only the first
        ''' result set of the query.
        ''' </summary>
        <Obsolete()> _
         Public Overloads Shared Function GetDT(ByVal CN As SqlConnection, ByVal sqlString As String) As DataTable
            Dim result As DataTable
            Dim Adapter As SqlDataAdapter = New SqlDataAdapter(sqlString, CN)
            result = New DataTable

            Try
                rwl.AcquireWriterLock(rwlTimeout)

                Try
                    If (CN.State = ConnectionState.Closed) Then CN.Open()

                    Try
                        Adapter.Fill(result)
                    Catch ex As Exception
                        Throw ex
                    Finally
                        CN.Close()
                    End Try
                Catch ex As Exception
                    Throw ex
                Finally
                    rwl.ReleaseWriterLock()
                End Try

            Catch ex As Exception
                Throw ex
            End Try

            Return result
        End Function
#End Region

#Region "GetScalar"
        ''' <summary>
        ''' ExecuteScalar returns the first column of the first row, Nothing when there are no rows,
        ''' and DBNull.Value when that cell is NULL.
        ''' </summary>
        Public Overloads Shared Function GetScalar(ByVal ConnectionStr As String, ByVal sqlString As String) As Object
            Dim CN As System.Data.SqlClient.SqlConnection = New System.Data.SqlClient.SqlConnection(ConnectionStr)
            Dim SQLCMD As SqlCommand = New SqlCommand(sqlString, CN)

            Try
                CN.Open()
                Try
                    ' Assigning to the function name sets the return value; the connection is then
                    ' closed and disposed in Finally before the function returns.
                    GetScalar = SQLCMD.ExecuteScalar()
                Catch ex As Exception
                    Throw ex
                Finally
                    CN.Close()
                    CN.Dispose()
                End Try

            Catch ex As Exception
                Throw ex
            End Try
        End Function
        Public Overloads Shared Function GetScalar(ByVal CN As SqlConnection, ByVal sqlString As String) As Object
            Dim SQLCMD As SqlCommand = New SqlCommand(sqlString, CN)

            Try
                rwl.AcquireWriterLock(rwlTimeout)
                Try
                    If (CN.State = ConnectionState.Closed) Then CN.Open()

                    ' Returning from inside Try still runs Finally, so the connection is closed
                    ' and the lock released before the value reaches the caller.
                    Return SQLCMD.ExecuteScalar()
                Catch ex As Exception
                    Throw ex
                Finally
                    ' Close runs before the lock is released, so no other locked call can touch
                    ' the connection while it is still open.
                    CN.Close()
                    rwl.ReleaseWriterLock()
                End Try
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        Public Overloads Shared Function GetScalar(ByVal CN As SqlConnection, ByVal sqlCommand As SqlCommand) As Object

            Try
                rwl.AcquireWriterLock(rwlTimeout)
                Try
                    If (CN.State = ConnectionState.Closed) Then CN.Open()

                    ' The command is rebound to CN, as in the matching Execute overload.
                    sqlCommand.Connection = CN
                    Return sqlCommand.ExecuteScalar()

                Catch ex As Exception
                    Throw ex
                Finally
                    CN.Close()
                    rwl.ReleaseWriterLock()
                End Try
            Catch ex As Exception
                Throw ex
            End Try
        End Function
#End Region

#Region "Util Methods"

        ''' <summary>
        ''' Produces a literal for building SQL text: embedded quotes are doubled and surrounding
        ''' blanks trimmed. For example, "  O'Brien " gives 'O''Brien'. Nothing, "" or only
        ''' whitespace gives the unquoted keyword NULL.
        ''' </summary>
        Public Shared Function Str2DB(ByVal value As String) As String
            If Not (value Is Nothing) Then
                value = value.Replace(Chr(0), " ") 'Se ha sustituido por espacio, para no tener conflictos con el StoredProcedure
                ' The check runs after null characters become spaces, so a string of only Chr(0)
                ' also yields NULL.
                If value.Trim = "" Then
                    Return "NULL"
                Else
                    Return "'" & value.Trim.Replace("'", "''") & "'"
                End If
            Else
                Return "NULL"
            End If
        End Function
        ''' <summary>
        ''' A Nullable without a value maps to NULL; otherwise the DateTime overload formats it.
        ''' </summary>
        Public Shared Function Date2DB(ByVal data As Nullable(Of DateTime)) As String
            If Not data.HasValue Then
                Return "NULL"
            End If
            Return Date2DB(data.Value)
        End Function
        Public Shared Function Date2DB(ByVal value As DateTime) As String
            ' Nothing for a DateTime is DateTime.MinValue, so that value is written as NULL rather
            ' than as a date.
            If value = Nothing Then
                Return "NULL"
            Else
                ' Produces an ISO 8601 literal with a T between date and time, in the invariant
                ' culture's calendar and separators, which SQL Server reads the same way under any
                ' language or DATEFORMAT setting. Milliseconds are dropped.
                Return "'" & value.ToString("yyyy-MM-ddTHH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "'"
            End If
        End Function
        ''' <summary>
        ''' SQL bit literal, unquoted, for splicing into statement text.
        ''' </summary>
        Public Shared Function Bit2DB(ByVal b As Boolean) As String
            If b Then
                Return "1"
            Else
                Return "0"
            End If
        End Function
        ''' <summary>
        ''' A Nothing or zero-length array maps to NULL; otherwise the 0x prefix makes the text from
        ''' General.Byte2Hex a binary literal.
        ''' </summary>
        Public Shared Function Binary2DB(ByVal b As Byte()) As String
            If (b Is Nothing) OrElse (b.Length = 0) Then
                Return "NULL"
            Else
                Return "0x" & General.Byte2Hex(b)
            End If
        End Function

        ''' <summary>
        ''' Looks only at the first table: a DataSet whose first table is empty counts as empty even
        ''' if later tables have rows.
        ''' </summary>
        Public Shared Function IsEmptyDataset(ByVal ds As DataSet) As Boolean
            If ds Is Nothing Then
                Return True
            ElseIf (ds.Tables.Count > 0) AndAlso (ds.Tables(0).Rows.Count > 0) Then
                Return False
            Else
                Return True
            End If
        End Function
        ''' <summary>
        ''' Counts rows of the first table only; Nothing or a DataSet with no tables gives 0.
        ''' </summary>
        Public Shared Function RowCount(ByVal ds As DataSet) As Integer
            If ds Is Nothing OrElse ds.Tables.Count <= 0 Then
                Return 0
            Else
                Return ds.Tables(0).Rows.Count
            End If
        End Function
        ''' <summary>
        ''' Returns a DataSet with the same schema holding the first-table rows that match
        ''' filterExpression, which uses DataTable.Select expression syntax; every other table in
        ''' the result stays empty.
        ''' </summary>
        Public Shared Function SelectRows(ByVal ds As DataSet, ByVal filterExpression As String) As DataSet
            ' Clone copies tables and constraints but no rows, so the result starts with an empty
            ' first table to import into.
            Dim result As DataSet = ds.Clone
            If Not IsEmptyDataset(ds) Then
                Dim rows As DataRow() = ds.Tables(0).Select(filterExpression)
                For Each row As DataRow In rows
                    ' ImportRow copies the row's values and RowState into the cloned table,
                    ' leaving the source DataSet unchanged.
                    result.Tables(0).ImportRow(row)
                Next
            End If
            Return result
        End Function

#End Region

#Region "CreateParameter"

        ''' <summary>
        ''' Passes zero precision and scale, which suits non-decimal types.
        ''' </summary>
        Public Shared Function CreateParameter(ByVal Name As String, ByVal Type As SqlDbType, ByVal Size As Integer, ByVal Direction As ParameterDirection, ByVal IsNullable As Boolean, ByVal Value As Object) As SqlParameter
            Return CreateParameter(Name, Type, Size, 0, 0, Direction, IsNullable, Value)
        End Function

        Public Shared Function CreateParameter(ByVal Name As String, ByVal Type As SqlDbType, ByVal Size As Integer, ByVal Precision As Byte, ByVal Scale As Byte, ByVal Direction As ParameterDirection, ByVal IsNullable As Boolean, ByVal Value As Object) As SqlParameter
            ' A Nothing value on a nullable parameter is sent as DBNull.Value, so the database
            ' receives NULL; a Nothing value on a non-nullable parameter is passed through
            ' unchanged.
            If (Value Is Nothing) AndAlso IsNullable Then
                ' SourceColumn is empty and the row version is Default, because the parameter is
                ' meant for direct command use rather than adapter updates.
                Return New SqlParameter(Name, Type, Size, Direction, IsNullable, Precision, Scale, String.Empty, DataRowVersion.Default, DBNull.Value)
            Else
                Return New SqlParameter(Name, Type, Size, Direction, IsNullable, Precision, Scale, String.Empty, DataRowVersion.Default, Value)
            End If
        End Function

#End Region

#End Region

    End Class
#End Region

End Namespace
