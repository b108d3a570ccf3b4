Imports System.Data.SqlClient
Imports rentevan.Database

''' <summary>
''' Starts the SQL Server stand-in of stubs/SqlServer on a free loopback port and creates the
''' library's tables on it through SQLDataAccess.
''' </summary>
Public Class SqlServerFixture
  Implements IDisposable

  Public ReadOnly Port As Integer
  Public ReadOnly ConnectionString As String
  Private ReadOnly server As Process

  Public Sub New()
    ' Binding a listener to port 0 lets the system pick a free port. The listener is stopped so
    ' the server process can take that port.
    Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
    probe.Start()
    Port = DirectCast(probe.LocalEndpoint, Net.IPEndPoint).Port
    probe.Stop()
    Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
    server = Process.Start(New ProcessStartInfo("mono", "SqlServerStub.exe " & Port) With {
                             .UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = folder})
    ' Reading the first output line blocks until the server reports it is listening, so no
    ' connection is tried too early.
    Assert.StartsWith("SQL Server stand-in listening", server.StandardOutput.ReadLine())
    ConnectionString = "Data Source=127.0.0.1," & Port & ";User ID=scanner;Password=secret"
    ' The schema runs once here, so the tables exist before any test in the class.
    SQLDataAccess.Execute(ConnectionString, File.ReadAllText(IO.Path.Combine(folder, "Database", "schema.sql")))
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    server.Kill()
  End Sub
End Class

''' <summary>
''' The class fixture shares one server among all tests here, so rows pile up across tests. Each
''' test filters by its own source value or section to see only its own rows.
''' </summary>
Public Class SqlServerTests
  Implements IClassFixture(Of SqlServerFixture)

  Private ReadOnly cs As String

  Public Sub New(ByVal fixture As SqlServerFixture)
    cs = fixture.ConnectionString
  End Sub

  Private Function Rows(ByVal sql As String) As DataRow()
    Return SQLDataAccess.GetDS(cs, sql).Tables(0).Rows.Cast(Of DataRow).ToArray
  End Function

  ''' <summary>
  ''' Each kind of Execute overload writes a row; the connection each one opens comes back closed,
  ''' while Execute(command) leaves the command's open connection open.
  ''' </summary>
  <Fact>
  Public Sub ExecuteOverloadsWriteThroughEachKindOfConnection()
    ' Execute returns the count of affected rows, 1 for each single-row insert.
    Assert.Equal(1, SQLDataAccess.Execute(cs, "INSERT INTO eventlog (type, source, event, data) VALUES ('I', 'exec', 1, " & SQLDataAccess.Binary2DB({0, 1, 255, 16}) & ")"))
    Dim cn As New SqlConnection(cs)
    Assert.Equal(1, SQLDataAccess.Execute(cn, "INSERT INTO eventlog (type, source, event) VALUES ('W', 'exec', 2)"))
    ' A connection handed over closed is opened for the call and comes back closed.
    Assert.Equal(ConnectionState.Closed, cn.State)
    Dim cmd As New SqlCommand("INSERT INTO eventlog (type, [date], source, event, data) VALUES (@type, @date, 'exec', @event, @data)")
    cmd.Parameters.Add(SQLDataAccess.CreateParameter("@type", SqlDbType.Char, 1, ParameterDirection.Input, True, "C"))
    cmd.Parameters.Add(SQLDataAccess.CreateParameter("@date", SqlDbType.DateTime, 8, ParameterDirection.Input, True, #3/4/2024 5:06:07 AM#))
    cmd.Parameters.Add(SQLDataAccess.CreateParameter("@event", SqlDbType.Int, 4, ParameterDirection.Input, False, 3))
    ' @data is nullable and Nothing, so the third row stores DBNull.
    cmd.Parameters.Add(SQLDataAccess.CreateParameter("@data", SqlDbType.VarBinary, 10, ParameterDirection.Input, True, Nothing))
    Assert.Equal(1, SQLDataAccess.Execute(cn, cmd))
    Assert.Equal(ConnectionState.Closed, cn.State)
    ' The test opens cn itself, and Execute(cmd) is expected to leave it open.
    cn.Open()
    cmd.Parameters("@event").Value = 4
    cmd.Parameters("@data").Value = New Byte() {1, 2}
    Assert.Equal(1, SQLDataAccess.Execute(cmd))
    Assert.Equal(ConnectionState.Open, cn.State)
    cn.Close()
    ' Ordering by event gives events 1 to 4. The third and fourth rows both carry type C from the
    ' shared parameters.
    Dim written As DataRow() = Rows("SELECT type, [date], event, data FROM eventlog WHERE source = 'exec' ORDER BY event")
    Assert.Equal({"I", "W", "C", "C"}, written.Select(Function(r) r(0)))
    Assert.Equal(#3/4/2024 5:06:07 AM#, written(3)(1))
    Assert.Equal({1, 2, 3, 4}, written.Select(Function(r) CInt(r(2))))
    Assert.Equal(DBNull.Value, written(2)(3))
    Assert.Equal(New Byte() {0, 1, 255, 16}, written(0)(3))
    Assert.Equal(New Byte() {1, 2}, written(3)(3))
  End Sub

  ''' <summary>
  ''' GetDS, GetDT and GetScalar read through each kind of overload and close what they open.
  ''' </summary>
  <Fact>
  Public Sub ReadOverloadsGetTheRows()
    ' One of the three rows has a NULL event.
    SQLDataAccess.Execute(cs, "INSERT INTO eventlog (type, source, event) VALUES ('I', 'read', 1), ('W', 'read', 2), ('C', 'read', NULL)")
    ' The two statements give two tables in the DataSet.
    Const sql As String = "SELECT type, event FROM eventlog WHERE source = 'read' ORDER BY type; SELECT count(*) FROM eventlog WHERE source = 'read'"
    Dim ds As DataSet = SQLDataAccess.GetDS(cs, sql)
    Assert.Equal(2, ds.Tables.Count)
    Assert.Equal({"C", "I", "W"}, ds.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) r("type")))
    Assert.Equal(3, CInt(ds.Tables(1).Rows(0)(0)))
    Dim cn As New SqlConnection(cs)
    Assert.Equal(3, SQLDataAccess.GetDS(cn, sql).Tables(0).Rows.Count)
    Assert.Equal(ConnectionState.Closed, cn.State)
    Dim cmd As New SqlCommand("SELECT event FROM eventlog WHERE source = @source AND event > @min")
    cmd.Parameters.AddWithValue("@source", "read")
    cmd.Parameters.AddWithValue("@min", 1)
    ' With @min 1, only event 2 qualifies, because the NULL event fails the comparison.
    Assert.Equal(2, SQLDataAccess.GetDS(cn, cmd).Tables(0).Rows(0)(0))
    Assert.Equal(ConnectionState.Closed, cn.State)
    Assert.Equal(2, SQLDataAccess.GetDS(cmd).Tables(0).Rows(0)(0))
    Assert.Equal(ConnectionState.Closed, cn.State)
#Disable Warning BC40008
    Assert.Equal(3, SQLDataAccess.GetDT(cn, sql).Rows.Count)
#Enable Warning BC40008
    Assert.Equal(ConnectionState.Closed, cn.State)
    Assert.Equal(3, CInt(SQLDataAccess.GetScalar(cs, "SELECT count(*) FROM eventlog WHERE source = 'read'")))
    Assert.Equal("W", SQLDataAccess.GetScalar(cn, "SELECT type FROM eventlog WHERE source = 'read' AND event = 2"))
    Assert.Equal(ConnectionState.Closed, cn.State)
    ' A matching row with a NULL value gives DBNull, while no row at all gives Nothing.
    Assert.Equal(DBNull.Value, SQLDataAccess.GetScalar(cn, New SqlCommand("SELECT event FROM eventlog WHERE source = 'read' AND type = 'C'")))
    Assert.Equal(ConnectionState.Closed, cn.State)
    Assert.Null(SQLDataAccess.GetScalar(cs, "SELECT event FROM eventlog WHERE source = 'none'"))
  End Sub

  <Fact>
  Public Sub BadStatementSurfacesAndClosesTheConnection()
    Dim cn As New SqlConnection(cs)
    ' The syntax error reaches the caller as a SqlException, and cn is closed afterwards. The last
    ' line shows the same connection still works.
    Dim ex As SqlException = Assert.Throws(Of SqlException)(Function() SQLDataAccess.Execute(cn, "SELEC 1"))
    Assert.Contains("syntax error", ex.Message)
    Assert.Equal(ConnectionState.Closed, cn.State)
    Assert.Throws(Of SqlException)(Function() SQLDataAccess.GetDS(cs, "SELECT nothing FROM nowhere"))
    Assert.Equal(1, SQLDataAccess.GetScalar(cn, "SELECT 1"))
  End Sub

  ''' <summary>
  ''' Windows authentication cannot be had here, so the overloads that choose it are checked on
  ''' the connection string they build; a SQL login's connection is opened for real.
  ''' </summary>
  <Fact>
  Public Sub GetConnectionBuildsTheConnectionString()
    Assert.Equal("Data Source=srv;Application Name=rentevan;Integrated Security=SSPI;", SQLDataAccess.GetConnection("srv").ConnectionString)
    Assert.Equal("Data Source=srv;Initial Catalog=db;Application Name=rentevan;Integrated Security=SSPI;", SQLDataAccess.GetConnection("srv", "db").ConnectionString)
    ' An empty user name falls back to integrated security even when a password is given.
    Assert.Equal("Data Source=srv;Initial Catalog=db;Application Name=rentevan;Integrated Security=SSPI;", SQLDataAccess.GetConnection("srv", "db", "", "pw").ConnectionString)
    ' False chooses a SQL login, with an empty User ID and Password.
    Assert.Equal("Data Source=srv;Application Name=rentevan;User ID=;Password=;", SQLDataAccess.GetConnection("srv", False).ConnectionString)
    Dim server As String = New SqlConnectionStringBuilder(cs).DataSource
    Dim cn As SqlConnection = SQLDataAccess.GetConnection(server, "master", "scanner", "secret")
    Assert.Equal("scanner", SQLDataAccess.GetScalar(cn, "SELECT suser_sname()"))
  End Sub

  ''' <summary>
  ''' Writing a key twice updates the row rather than adding one, and the trailing space is trimmed.
  ''' A missing key gives Nothing or the given default. DelKey removes only the named key.
  ''' </summary>
  Private Sub ConfigJob(ByVal cfg As cConfig, ByVal section As String)
    cfg.Value(section, "Input") = "in"
    cfg.Value(section, "Output") = "out"
    cfg.Value(section, "Input") = "again "
    Assert.Equal("again", cfg.Value(section, "Input"))
    Assert.Equal("out", cfg.Value(section, "Output"))
    Assert.Null(cfg.Value(section, "Missing"))
    Assert.Equal("default", cfg.Value(section, "Missing", "default"))
    Assert.Equal(1, SQLDataAccess.GetScalar(cs, "SELECT count(*) FROM syscfg WHERE cfg_section = '" & section & "' AND cfg_key = 'Input'"))
    cfg.DelKey(section, "Input")
    Assert.Null(cfg.Value(section, "Input"))
    Assert.Equal("out", cfg.Value(section, "Output"))
  End Sub

  ''' <summary>
  ''' As on SQL Server, section and key match whatever their case.
  ''' </summary>
  <Fact>
  Public Sub ConfigSqlClientOnAnOpenConnection()
    Using cn As New SqlConnection(cs)
      cn.Open()
      ' This configuration works on a connection opened by the caller.
      Dim cfg As New cConfig With {.Location = cConfig.Locations.SQLClient, .dbConnection = cn}
      ConfigJob(cfg, "Direct")
      cfg.Value("Case", "Key") = "first"
      cfg.Value("CASE", "key") = "second"
      Assert.Equal("second", cfg.Value("case", "KEY"))
      Assert.Equal(1, SQLDataAccess.GetScalar(cs, "SELECT count(*) FROM syscfg WHERE lower(cfg_section) = 'case'"))
    End Using
  End Sub

  <Fact>
  Public Sub ConfigSqlClientThroughDelegates()
    ' The read delegate returns a DataSet and the write delegate returns an affected-row count.
    Dim cfg As New cConfig With {.Location = cConfig.Locations.SQLClient,
                                 .DBReadFnc = Function(sql) SQLDataAccess.GetDS(cs, sql),
                                 .DBWriteFnc = Function(sql) SQLDataAccess.Execute(cs, sql)}
    ConfigJob(cfg, "Delegates")
    ' cfg_rid stays unique across every syscfg row, including those of other tests on the shared
    ' server.
    Dim ids As Integer() = Rows("SELECT cfg_rid FROM syscfg ORDER BY cfg_rid").Select(Function(r) CInt(r(0))).ToArray
    Assert.Equal(ids.Distinct.Count, ids.Length)
  End Sub

  ''' <summary>
  ''' Both Log overloads insert a row; without UserName the login's name comes from suser_sname().
  ''' </summary>
  <Fact>
  Public Sub LogSqlServerTargetInsertsRows()
    Dim log As New cLog With {.LogTarget = cLog.LogTargets.SqlServer, .ConnectionString = cs, .Application = "SqlLog", .Computer = "scan-pc"}
    ' With no UserName set, the user is the login's own name from suser_sname().
    log.Log("1 no user", cLog.EventTypes.Warning)
    log.UserName = "maria"
    log.Log("2 named user")
    ' The user and computer arguments override the properties for this entry only, and Nothing
    ' writes them empty.
    log.Log("3 arguments", cLog.EventTypes.Critical, "jose", "other-pc")
    log.Log("4 audit", cLog.EventTypes.Audit, Nothing, Nothing)
    ' The descriptions start with 1 to 4, so ordering by description gives the order of the calls.
    Dim logged As DataRow() = Rows("SELECT type, [user], computer, [description], event, category, [date] FROM eventlog WHERE source = 'SqlLog' ORDER BY [description]")
    Assert.Equal({"W|scanner|scan-pc|1 no user", "I|maria|scan-pc|2 named user", "C|jose|other-pc|3 arguments", "A|||4 audit"},
                 logged.Select(Function(r) String.Join("|", r.ItemArray.Take(4))))
    Assert.All(logged, Sub(r)
                         Assert.Equal(1, r("event"))
                         Assert.Equal(DBNull.Value, r("category"))
                         Assert.InRange(CDate(r("date")), Date.Now.AddMinutes(-5), Date.Now.AddMinutes(5))
                       End Sub)
  End Sub

  ''' <summary>
  ''' A failed insert gives its connection back, so with a pool of one the next entry still gets in.
  ''' </summary>
  <Fact>
  Public Sub LogSqlServerTargetReleasesTheConnectionOfAFailedInsert()
    ' With a pool of one, a failed insert that kept its connection would make the last entry wait
    ' and fail after 3 seconds. Both failing calls return without throwing.
    Dim log As New cLog With {.LogTarget = cLog.LogTargets.SqlServer, .ConnectionString = cs & ";Max Pool Size=1;Connect Timeout=3", .Application = "PoolLog", .TableName = "missing"}
    log.Log("lost")
    log.Log("lost", cLog.EventTypes.Info, "jose", "other-pc")
    log.TableName = "eventlog"
    log.Log("kept")
    Assert.Equal({"kept"}, Rows("SELECT [description] FROM eventlog WHERE source = 'PoolLog'").Select(Function(r) r(0)))
  End Sub

End Class
