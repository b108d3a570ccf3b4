Imports System.Globalization
Imports System.IO
Imports System.Reflection
''' <summary>
''' Writes each entry to every target selected in LogTarget and to the optional callback. Each
''' target has its own Try, so a failing target does not stop the others.
''' </summary>
Public Class cLog

  ''' <summary>
  ''' The values are powers of two so targets can be combined with Or and tested with And.
  ''' </summary>
  Public Enum LogTargets
    File = 1
    Console = 2
    EventLog = 4
    SqlServer = 8
  End Enum

  ''' <summary>
  ''' These are plain values, not flags; only the first letter of each name is written to the file
  ''' and the table.
  ''' </summary>
  Public Enum EventTypes
    Info = 1
    Warning = 2
    Critical = 3
    Audit = 4
  End Enum

  Private mLogFileName, mDateFormat, mTimeFormat As String,
   mSeparator, mDateTimeSeparator As String
  Private mTrimOnLog As Boolean

  Private mTrimFileSize As Long
  Private mLogging As Boolean
  Private mApplication As String

  Private Const mAppLen As Integer = 15 'separator Application Name
  ''' <summary>
  ''' Measured in KB: 5120 KB is 5 MB.
  ''' </summary>
  Private Const mDefTrimFileSize As Integer = 1024 * 5 'En KB, 5 Mb
  Private Const mDefTrimRatio As Integer = 10

  Private Const cLogEventInfo As String = "I"
  Private Const cLogEventWarning As String = "W"
  Private Const cLogEventCritical As String = "C"

  Public LogTarget As LogTargets = LogTargets.File
  Public Delegate Sub WritingLog(ByVal message As String, ByVal eventType As EventTypes, ByVal application As String)
  Public SaveLogFunction As WritingLog

  Private _computer As String
  Private _tableName As String
  Private _userName As String
  Private _connectionString As String

  Private _DailyLog As Boolean
  Private _logPath As String
  Private _TrimRatio As Short
  Private fErrorMsg As frmErrorMsg

  ''' <summary>
  ''' Setting each property to an empty value applies its default: path and name from the assembly,
  ''' "yyyyMMdd" and "HHmmss" formats, and single-space separators. Log reads the fields directly,
  ''' so these defaults must be set before the first entry.
  ''' </summary>
  Public Sub New()
    DailyLog = False
    LogPath = ""
    LogFileName = ""
    Application = ""
    DateFormat = ""
    TimeFormat = ""
    DateTimeSeparator = ""
    Separator = ""
    TrimOnLog = True
    TrimFileSize = mDefTrimFileSize
    TrimRatio = mDefTrimRatio
  End Sub

#Region " Parameters "

#Region "SQLServer"
  Public Property Computer As String
    Get
      ' Falls back to the DNS host name and keeps it for later reads.
      If String.IsNullOrEmpty(_computer) Then
        _computer = System.Net.Dns.GetHostName
      End If
      Return _computer
    End Get
    Set(value As String)
      _computer = value
    End Set
  End Property
  ''' <summary>
  ''' Name of table for saving logs
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property TableName As String
    Get
      If String.IsNullOrEmpty(_tableName) Then
        _tableName = "eventlog"
      End If
      Return _tableName
    End Get
    Set(value As String)
      _tableName = value
    End Set
  End Property
  ''' <summary>
  ''' UserName that will be inserted on log 
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property UserName As String
    Get
      Return _userName
    End Get
    Set(value As String)
      _userName = value
    End Set
  End Property
  ''' <summary>
  ''' Url for connecting to SQL Server
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks>example  server=SERVERNAME;uid=USERNAME;database=DATABASE;pwd=PASSWORD</remarks>
  Public Property ConnectionString As String
    Get
      Return _connectionString
    End Get
    Set(value As String)
      _connectionString = value
    End Set
  End Property
#End Region

  Public Sub PurgeFilesByAge(daysCount As Short)
    Try
      If daysCount > 0 Then
        Dim fileNamePattern As String = LogFileName
        ' With DailyLog on, LogFileName ends in "-yyyyMMdd.log", which is exactly 13 characters,
        ' so cutting 13 leaves the base name. For "app-yyyyMMdd.log" the pattern becomes
        ' "app-????????.log". A name shorter than 13 characters makes Substring throw, and the
        ' outer Catch logs that as a warning.
        fileNamePattern = fileNamePattern.Substring(0, fileNamePattern.Length - 13) & "-????????.log"
        Dim logFiles As String() = Directory.GetFiles(LogPath, fileNamePattern)
        ' Nothing is deleted while there are no more files than daysCount, however old they are.
        If logFiles.Length > daysCount Then
          For Each logFile In logFiles
            Try
              ' This takes the 8 characters just before the 4-character ".log" extension, which is
              ' the date stamp. Files whose stamp does not parse as yyyyMMdd are left in place.
              Dim dateStamp As String = logFile.Substring(logFile.Length - 8 - 4, 8)
              Dim dateTimeLogFile As Date
              If Date.TryParseExact(dateStamp, "yyyyMMdd", DateTimeFormatInfo.InvariantInfo, DateTimeStyles.None, dateTimeLogFile) Then
                Dim now As DateTime = DateTime.Now
                Dim diferencia As TimeSpan = now.Subtract(dateTimeLogFile)
                ' The stamp parses to midnight, and Days counts whole days only. With daysCount 7,
                ' a file 8 days and some hours old has Days 8 and is deleted; one 7 days and some
                ' hours old is kept.
                If diferencia.Days > daysCount Then
                  Dim finfo As New FileInfo(logFile)
                  finfo.Delete()
                  ' This entry goes through Log and, with a File target, is appended to today's
                  ' file, which this loop never deletes because its age is 0 days.
                  Log("Purgefiles - Log file was deleted " & logFile, EventTypes.Info)
                  finfo = Nothing
                End If
              End If
            Catch ex As Exception
              Log("PurgeLogfiles " & GetExceptionText(ex, "Error: Source = {s} - Message = {m} - Trace = {r}"), EventTypes.Warning)
            End Try
          Next
        End If
      End If
    Catch ex As Exception
      Log("PurgeLogfiles " & GetExceptionText(ex, "Error: Source = {s} - Message = {m} - Trace = {r}"), EventTypes.Warning)
    End Try
  End Sub
  Public Sub PurgeFilesByCount(numberOfFiles As Short)
    Try
      If numberOfFiles > 0 Then
        Dim fileNamePattern As String = LogFileName
        ' This is the same 13-character cut as in PurgeFilesByAge, so the pattern matches every
        ' daily file of this log, today's included.
        fileNamePattern = fileNamePattern.Substring(0, fileNamePattern.Length - 13) & "-????????.log"
        Dim logFiles As String() = Directory.GetFiles(LogPath, fileNamePattern)
        If logFiles.Length > numberOfFiles Then
          ' The names differ only in the yyyyMMdd stamp, so sorting by name puts the oldest first.
          Array.Sort(logFiles)
          ' Indices 0 through lastIndex are deleted and the rest kept. With 10 files and
          ' numberOfFiles 3, lastIndex is 6, so seven files go and the three newest stay.
          Dim lastIndex As Integer = logFiles.Length - 1 - numberOfFiles
          For i As Integer = 0 To lastIndex
            Try
              Dim finfo As New FileInfo(logFiles(i))
              finfo.Delete()
              Log("PurgeFiles - Log file was deleted " & logFiles(i), EventTypes.Info)
              finfo = Nothing
            Catch ex As Exception
              Log("PurgeLogFiles " & GetExceptionText(ex, "Error: Source = {s} - Message = {m} - Trace = {r}"), EventTypes.Warning)
            End Try
          Next
        End If
      End If
    Catch ex As Exception
      Log("PurgeLogFiles " & GetExceptionText(ex, "Error: Source = {s} - Message = {m} - Trace = {r}"), EventTypes.Warning)
    End Try

  End Sub


  ''' <summary>
  ''' Indicates if will be daily logfile or not
  ''' </summary>
  ''' <remarks></remarks>
  Public Property DailyLog As Boolean
    Get
      Return _DailyLog
    End Get
    Set(value As Boolean)
      _DailyLog = value
    End Set
  End Property
  ''' <summary>
  ''' Return the folder where logs will be generated
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property LogPath As String
    Get
      Return _logPath
    End Get
    Set(value As String)
      If String.IsNullOrEmpty(value) Then
        Dim assemblyLocation As String
        If Not System.Reflection.Assembly.GetEntryAssembly() Is Nothing Then
          assemblyLocation = System.Reflection.Assembly.GetEntryAssembly().Location()
        ElseIf Not System.Reflection.Assembly.GetExecutingAssembly() Is Nothing Then
          assemblyLocation = System.Reflection.Assembly.GetExecutingAssembly().Location
        Else : assemblyLocation = String.Empty
        End If
        ' The folder keeps its trailing separator. With no assembly location, LastIndexOf gives -1
        ' and the path becomes empty.
        _logPath = assemblyLocation.Substring(0, assemblyLocation.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)
      Else : _logPath = FixFolder(value)
      End If
    End Set
  End Property
  ''' <summary>
  ''' Gets or sets the log filename
  ''' </summary>
  ''' <value>The name of the log file.</value>
  ''' <returns>The log's filename</returns>
  ''' <remarks>
  ''' <h4 class="Heading2">Remarks</h4>
  '''    If no log file is specified, and empty string is returned.<br/> 
  '''    If no log file is specified when trying to get the property value, the
  '''    logger will try to use the current assembly name and the ".log" extension ('assembly.log').<br/>
  ''' <h4 class="Heading2">Example</h4>
  ''' <code>
  '''   //Gets and sets the Logfile name
  '''   'Setting the Logfile Name...
  '''   Logger.LogfileName = "mylog.log"
  '''   'Retrieving the Logfile Name...
  '''   Dim LogfileName = Logger.LogfileName
  ''' </code>
  ''' </remarks>
  Public Property LogFileName As String
    Get
      ' The daily name is recomputed from the clock on every read, so entries move to a new file
      ' after midnight with no stored state. Any folder part of mLogFileName is dropped and its
      ' extension replaced by ".log", so "trace.txt" becomes "trace-yyyyMMdd.log".
      If DailyLog = False Then Return mLogFileName
      Dim lDateStamp As String = System.DateTime.Now.ToString("yyyyMMdd", CultureInfo.InvariantCulture)
      Dim logFileInfo As FileInfo = New FileInfo(mLogFileName)
      Dim result As String = logFileInfo.Name.Substring(0, logFileInfo.Name.Length -
                                                        logFileInfo.Extension.Length) & "-" & lDateStamp & ".log"
      logFileInfo = Nothing
      Return result
    End Get
    Set(value As String)
      ' In VB, both an empty string and Nothing compare equal to "", so either one selects the
      ' assembly-name default, e.g. "MyApp.exe" gives "MyApp.log".
      If value = "" Then
        If Not System.Reflection.Assembly.GetEntryAssembly() Is Nothing Then
          Dim lAssembly As FileInfo = New FileInfo(System.Reflection.Assembly.GetEntryAssembly().Location)
          mLogFileName = lAssembly.Name.Substring(0, lAssembly.Name.Length - lAssembly.Extension.Length) & ".log"
          lAssembly = Nothing
        ElseIf Not System.Reflection.Assembly.GetExecutingAssembly() Is Nothing Then
          Dim lAssembly As FileInfo = New FileInfo(System.Reflection.Assembly.GetExecutingAssembly().Location)
          mLogFileName = lAssembly.Name.Substring(0, lAssembly.Name.Length - lAssembly.Extension.Length) & ".log"
          lAssembly = Nothing
        End If
      Else : mLogFileName = value
      End If
    End Set
  End Property

  Public Property FullLogPath As String
    Get
      Return FixFolder(LogPath) & LogFileName
    End Get
    Set(value As String)
      ' This splits at the last folder separator, which stays with the folder: "C:\logs\app.log"
      ' gives "C:\logs\" and "app.log". Without a separator the folder part is empty, so LogPath
      ' resets to the assembly folder and the whole value becomes the file name.
      LogPath = Mid(value, 1, InStrRev(value, IO.Path.DirectorySeparatorChar))
      LogFileName = Mid(value, InStrRev(value, IO.Path.DirectorySeparatorChar) + 1)
    End Set
  End Property
  ''' <summary>
  ''' Gets or sets the application Name that generate event 
  ''' </summary>
  ''' <value>This value will be truncate to 15 character</value>
  ''' <returns>Defined value or Assemby Name</returns>
  ''' <remarks></remarks>
  Public Property Application As String
    Get
      ' Falls back to the assembly name when empty and keeps it.
      If mApplication = "" Then mApplication = My.Application.Info.AssemblyName
      Return mApplication
    End Get
    Set(value As String)
      mApplication = value
    End Set
  End Property

  ''' <summary>
  ''' Gets or sets the Date Format that will be added in the file log.
  ''' </summary>
  ''' <value>Default: "yyyyMMdd"</value>
  ''' <returns>DateFormat Value as String</returns>
  ''' <remarks>
  ''' Sample: if DateFormat was not set, the default value is yyyyMMdd. if the log entry is logged on the 11/05/2006 for example, the 
  ''' resulting date part will be "20060511".
  ''' </remarks>
  Public Property DateFormat As String
    Get
      Return mDateFormat
    End Get
    Set(value As String)
      If value = vbNullString Then
        mDateFormat = "yyyyMMdd"
      Else : mDateFormat = value
      End If
    End Set
  End Property

  Public Property TimeFormat As String
    Get
      Return mTimeFormat
    End Get
    Set(ByVal value As String)
      If value = vbNullString Then
        mTimeFormat = "HHmmss"
      Else : mTimeFormat = value
      End If
    End Set
  End Property

  Public Property DateTimeSeparator As String
    Get
      Return mDateTimeSeparator
    End Get
    Set(value As String)
      If value = vbNullString Then
        mDateTimeSeparator = " "
      Else : mDateTimeSeparator = value
      End If
    End Set
  End Property

  Public Property Separator As String
    Get
      Return mSeparator
    End Get
    Set(value As String)
      If value = vbNullString Then
        mSeparator = " "
      Else : mSeparator = value
      End If
    End Set
  End Property


  ''' <summary>
  ''' Indicadts if Log Will make a log trimming
  ''' </summary>
  ''' <remarks></remarks>
  Public Property TrimOnLog As Boolean
    Get
      Return mTrimOnLog
    End Get
    Set(value As Boolean)
      mTrimOnLog = value
    End Set
  End Property
  ''' <summary>
  ''' FileSize when file Log will be trimmed 
  ''' </summary>
  ''' <value>Value must be high than 0</value>
  ''' <returns></returns>
  ''' <remarks>
  ''' 'When trimming, TrimFileSize - (TrimFileSize * TrimRatio / 100) will be keep
  '''    'To avoid trimming at every log, it must be leaved at least 0
  '''</remarks>
  Public Property TrimFileSize As Long
    Get
      Return mTrimFileSize
    End Get
    Set(value As Long)
      ' Negative sizes become 0, which disables trimming in TrimLog.
      If value < 0 Then
        mTrimFileSize = 0
      Else : mTrimFileSize = value
      End If
    End Set
  End Property
  ''' <summary>
  ''' Value on PorcentTo TRIM file , TrimRatio high values makes more ofently trim process
  ''' </summary>
  ''' <value>value between 0 and 100</value>
  ''' <returns>current value</returns>
  ''' <remarks></remarks>
  Public Property TrimRatio As Short
    Get
      Return _TrimRatio
    End Get
    Set(value As Short)
      ' The value is clamped to 0..100; Max and Min widen to Integer, so the result is converted
      ' back.
      _TrimRatio = CShort(Math.Min(Math.Max(value, 0), 100))
    End Set
  End Property
#End Region

#Region " Methods "

  Public Function TrimLog() As Boolean
    Dim lLimitCopy As Long
    Dim lFileSize As Long
    Dim file As Long
    Dim file2 As Integer
    Dim filebin() As Byte
    ' Daily logs are never trimmed here; they change file by date and are removed with the purge
    ' methods.
    If Not Me.DailyLog Then
      ' TrimFileSize is in KB. With the defaults of 5120 KB and ratio 10, this keeps 5120 * 0.9 =
      ' 4608 KB once the file exceeds TrimFileSize. A TrimRatio of 100 or a TrimFileSize of 0
      ' gives 0 here, which turns trimming off.
      lLimitCopy = CLng(mTrimFileSize * ((100 - TrimRatio) / 100)) 'N° of KB of bytes that will be keep
      'If mTrimFileSize is lessthan 1024*TrimRatio then it makes no sense tu replace the file 
      'by another with only a few bytes, so FileSize = minimum value
      If (FullLogPath <> "") And (lLimitCopy <> 0) Then
        file = FreeFile()
        ' This joins path and name directly, relying on LogPath ending in a separator as its
        ' setter leaves it.
        Dim lFileTmp As String = LogPath & LogFileName & ".tmp"
        ' Delete previous temporaly filelog if exists 
        If Dir(lFileTmp) <> "" Then Kill(lFileTmp)
        'Open file log as binary
        FileOpen(file, LogPath & LogFileName, OpenMode.Binary, OpenAccess.Read)
        Try
        'Get filelength
        lFileSize = LOF(file)
        'Prevent Errors:
        If lFileSize > 0 Then
          'if FileSize > mTrimFileSize next block is executed
          If lFileSize > mTrimFileSize * 1024 Then
            'File must be trimmed
            Dim targetSize As Long = lLimitCopy * 1024
            ' The array length sets how many bytes FileGet reads.
            ReDim filebin(targetSize - 1)
            'to tail
            Seek(file, lFileSize - targetSize + 1)
            'Moving last lLimitCopy K trimming all previous data  
            FileGet(file, filebin)
            file2 = FreeFile()
            'Opening temporanly file
            FileOpen(file2, lFileTmp, OpenMode.Binary, OpenAccess.Write)
            FilePut(file2, filebin)
            ' Both handles must be closed before Kill and Rename run on these files.
            FileClose(file)
            FileClose(file2)
            'original logfile is deleted
            Kill(LogPath & LogFileName)
            'New logfile with data trimmed renamed as original filelog
            Rename(lFileTmp, LogPath & LogFileName)
            TrimLog = True
          Else : FileClose(file)
          End If
        Else : FileClose(file)
        End If
        Catch
          ' A failed read or temp-file open closes the log before the error goes up.
          FileClose(file)
          Throw
        End Try
      End If
    End If
  End Function

  ''' <summary>
  ''' Logs the specified string value.
  ''' </summary>
  ''' <param name="Message">The message.</param>
  ''' <param name="EventType">Type of the event.</param>
  ''' <param name="WriteEventViewer">IF value is TRUE writes to application or specified event log Vista o higher.</param>
  ''' <remarks>
  ''' <h4 class="Heading2">Remarks</h4>
  '''   Although Logger.Log for Win32 allowed different Logfiles in different routes and names, if these values are not set
  '''   Logger.Log will try to use the current assembly's folder and name (i.e.: if the assembly is located in "c:\mydir\myassembly.exe",
  '''   and the LogFilename property has no value, Logger.Log will try to log to "myassembly.log" in the "c:\mydir" folder.<br/>
  ''' </remarks>
  Public Sub Log(Message As String, EventType As EventTypes, Optional WriteEventViewer As Boolean = True)
    ' Each line holds the timestamp, the application name left-padded to 15 characters, the first
    ' letter of the event type (I, W, C or A) and the message, joined by Separator. PadLeft never
    ' shortens, so longer names are written in full.
    Dim strMessageText As String = ""
    Try
      'Control EventType
      If Not System.Enum.IsDefined(EventType.GetType, EventType) Then EventType = EventTypes.Info
      'Create the string
      strMessageText = String.Format("{1}{0}{2}{0}{3}{0}{4}", mSeparator, _
         System.DateTime.Now.ToString(mDateFormat & mDateTimeSeparator & mTimeFormat), _
         Application.PadLeft(mAppLen, " "c), EventType.ToString("f").Substring(0, 1), Message)

      ' The getter returns _logPath, so this only reruns the setter when the path is empty or
      ' Nothing, which resets it to the assembly folder.
      If LogPath = String.Empty Then LogPath = _logPath

      Try
        ' The writer appends and is closed after each line, so the file is not held open between
        ' entries and TrimLog can reopen it.
        If (LogTarget And LogTargets.File) <> 0 Then
          'Writing to file
          Dim StreamWriter = New StreamWriter(String.Concat(LogPath, LogFileName), True)
          StreamWriter.WriteLine(strMessageText)
          StreamWriter.Close()
          If Not DailyLog Then
            'Trimming verification (not thread safe)
            If mTrimOnLog And Not mLogging Then
              ' The flag stops recursion: a successful TrimLog writes "Log file trimmed." through
              ' Log, which would otherwise try to trim again.
              mLogging = True
              If TrimLog() Then Log("Log file trimmed.")
              mLogging = False
            End If

          End If
        End If
      Catch fileException As Exception
        'if not possible to log ... we try to log to the EventViewer without writing to file
        Try
          ' If the file cannot be written, the error and the lost line go to the Windows event log
          ' instead, but only when WriteEventViewer is True.
          Dim eText As String = String.Format("Cannot log to {1}{2}{0}{3}{0}Logging: {4}", ControlChars.NewLine, LogPath, LogFileName, fileException.Message, strMessageText)
          WriteEvent(WriteEventViewer, Application, eText, EventLogEntryType.Error)
        Catch
        End Try
      End Try

      'processing EventLog
      Try
        If (LogTarget And LogTargets.EventLog) <> 0 Then
          Dim lTypeEvent As EventLogEntryType
          If EventType = cLog.EventTypes.Critical Then
            lTypeEvent = EventLogEntryType.Error
          End If
          If EventType = cLog.EventTypes.Info Then
            lTypeEvent = EventLogEntryType.Information
          End If
          If EventType = cLog.EventTypes.Warning Then
            lTypeEvent = EventLogEntryType.Warning
          End If
          If EventType = cLog.EventTypes.Audit Then
            lTypeEvent = EventLogEntryType.SuccessAudit
          End If
          ' The event source is the application name; EventLog.WriteEntry registers an unknown
          ' source on first use, which needs administrative rights.
          WriteEvent(WriteEventViewer, Application, Message, lTypeEvent)
        End If

      Catch ex As Exception
        Dim eText As String = String.Format("Cannot log to Event Log {1}{0}Logging: {2}", ControlChars.NewLine, ex.Message, strMessageText)
      End Try
      'Processing Console
      Try
        If (LogTarget And LogTargets.Console) = LogTargets.Console Then
          Console.WriteLine(strMessageText)
        End If

      Catch ex As Exception
        Dim eText As String = String.Format("Cannot log to Console {1}{0}Logging: {2}", ControlChars.NewLine, ex.Message, strMessageText)
        WriteEvent(WriteEventViewer, Application, eText, EventLogEntryType.Error)
      End Try


      Try
        ' The callback runs whatever LogTarget holds and receives the raw message, not the
        ' formatted line.
        If SaveLogFunction IsNot Nothing Then SaveLogFunction.Invoke(Message, EventType, Application)

      Catch ex As Exception
        Dim eText As String = String.Format("Cannot log to custom function {1}{0}Logging: {2}", ControlChars.NewLine, ex.Message, strMessageText)
        WriteEvent(WriteEventViewer, Application, eText, EventLogEntryType.Error)
      End Try

      'if we have a SQLServer database logging enabled, do it...
      Try
        If (LogTarget And LogTargets.SqlServer) = LogTargets.SqlServer Then
          If Not ConnectionString Is Nothing Then
            Dim typeCode As String = EventType.ToString("f").Substring(0, 1).ToUpper
            Dim lUserName As String
            ' Without a UserName, suser_sname() is placed in the statement so the server records
            ' the connection's login; otherwise the name is passed as the @user parameter.
            If UserName Is Nothing OrElse UserName = "" Then
              lUserName = "suser_sname()"
            Else : lUserName = "@user"
            End If
            Using mConnection As New SqlClient.SqlConnection(ConnectionString)
            'executes in the most simple way
            mConnection.Open()
            ' TableName goes into the command text because SQL parameters carry only values. The
            ' date comes from the server's getdate(), category and data are NULL, and event is
            ' always 1.
            Dim mCommand As New SqlClient.SqlCommand
            mCommand.Connection = mConnection
            'insert into [EventLog] (type,[date],source,category,event,[user],computer,[description],data )
            mCommand.CommandText = String.Format("insert into {0} (type,[date],source,category,event,[user],computer,[description],data ) " & _
                     "Values({1},{2},{3},{4},{5},{6},{7},{8},{9})", _
                     TableName, "@type", "getdate()", "@source", "NULL", 1, lUserName, "@computer", "@description", "NULL")
            mCommand.Parameters.AddWithValue("@type", typeCode)
            mCommand.Parameters.AddWithValue("@source", Application)
            If lUserName = "@user" Then mCommand.Parameters.AddWithValue("@user", UserName)
            mCommand.Parameters.AddWithValue("@computer", Computer)
            ' A parameter whose value is Nothing counts as not supplied, so a missing message is
            ' sent as DBNull and stored as NULL.
            mCommand.Parameters.AddWithValue("@description", If(CObj(Message), DBNull.Value))
            mCommand.ExecuteNonQuery()
            mConnection.Close()
            mConnection.Dispose()
            End Using
          End If
        End If
      Catch ex As Exception
        Dim eText As String = String.Format("Cannot log to SQL Database {1}{0}Logging: {2}", ControlChars.NewLine, ex.Message, strMessageText)
        WriteEvent(WriteEventViewer, Application, eText, EventLogEntryType.Error)
      End Try

    Catch ex As Exception
      'Something very bad happened
      Try
        WriteEvent(WriteEventViewer, Application, ex.Message, EventLogEntryType.FailureAudit)
      Catch
      End Try
    End Try
  End Sub

  Public Sub Log(ByVal message As String)
    Log(message, EventTypes.Info, True)
  End Sub

  ''' <summary>
  ''' This follows the same flow as the other Log overload, except for how the SQL Server row gets
  ''' its type, user and computer.
  ''' </summary>
  Public Sub Log(Message As String, EventType As EventTypes, User As String,
                 ComputerName As String, Optional WriteEventViewer As Boolean = True)
    Dim strMessageText As String = ""
    Try
      'Control EventType
      If Not System.Enum.IsDefined(EventType.GetType, EventType) Then EventType = EventTypes.Info
      'Create the string
      strMessageText = String.Format("{1}{0}{2}{0}{3}{0}{4}", mSeparator,
         System.DateTime.Now.ToString(mDateFormat & mDateTimeSeparator & mTimeFormat),
         Application.PadLeft(mAppLen, " "c), EventType.ToString("f").Substring(0, 1), Message)

      If LogPath = String.Empty Then LogPath = _logPath

      Try
        If (LogTarget And LogTargets.File) <> 0 Then
          'Writing to file
          Dim StreamWriter = New StreamWriter(String.Concat(LogPath, LogFileName), True)
          StreamWriter.WriteLine(strMessageText)
          StreamWriter.Close()
          If Not DailyLog Then
            'Trimming verification (not thread safe)
            If mTrimOnLog And Not mLogging Then
              mLogging = True
              If TrimLog() Then Log("Log file trimmed.")
              mLogging = False
            End If
          End If
        End If
      Catch fileException As Exception
        'if not possible to log ... we try to log to the EventViewer without writing to file
        Try
          Dim eText As String = String.Format("Cannot log to {1}{2}{0}{3}{0}Logging: {4}", ControlChars.NewLine,
                                              LogPath, LogFileName, fileException.Message, strMessageText)
          WriteEvent(WriteEventViewer, Application, eText, EventLogEntryType.Error)
        Catch
        End Try
      End Try

      'processing EventLog
      Try
        If (LogTarget And LogTargets.EventLog) <> 0 Then
          Dim lTypeEvent As EventLogEntryType
          If EventType = cLog.EventTypes.Critical Then
            lTypeEvent = EventLogEntryType.Error
          End If
          If EventType = cLog.EventTypes.Info Then
            lTypeEvent = EventLogEntryType.Information
          End If
          If EventType = cLog.EventTypes.Warning Then
            lTypeEvent = EventLogEntryType.Warning
          End If
          If EventType = cLog.EventTypes.Audit Then
            lTypeEvent = EventLogEntryType.SuccessAudit
          End If
          WriteEvent(WriteEventViewer, Application, Message, lTypeEvent)
        End If
      Catch ex As Exception
        Dim eText As String = String.Format("Cannot log to Event Log {1}{0}Logging: {2}", ControlChars.NewLine,
                                            ex.Message, strMessageText)
      End Try
      'Processing Console
      Try
        If (LogTarget And LogTargets.Console) = LogTargets.Console Then
          Console.WriteLine(strMessageText)
        End If
      Catch ex As Exception
        Dim eText As String = String.Format("Cannot log to Console {1}{0}Logging: {2}", ControlChars.NewLine,
                                            ex.Message, strMessageText)
        WriteEvent(WriteEventViewer, Application, eText, EventLogEntryType.Error)
      End Try

      Try
        If SaveLogFunction IsNot Nothing Then SaveLogFunction.Invoke(Message, EventType, Application)
      Catch ex As Exception
        Dim eText As String = String.Format("Cannot log to custom function {1}{0}Logging: {2}", ControlChars.NewLine,
                                            ex.Message, strMessageText)
        WriteEvent(WriteEventViewer, Application, eText, EventLogEntryType.Error)
      End Try

      'if we have a SQLServer database logging enabled, do it...
      Try
        If (LogTarget And LogTargets.SqlServer) = LogTargets.SqlServer Then
          If Not ConnectionString Is Nothing Then
            Dim typeCode As String = ""
            Select Case EventType
              Case EventTypes.Critical
                typeCode = cLogEventCritical
              Case EventTypes.Info
                typeCode = cLogEventInfo
              Case EventTypes.Warning
                typeCode = cLogEventWarning
              Case EventTypes.Audit
                typeCode = "A"
            End Select

            Using mConnection As New SqlClient.SqlConnection(ConnectionString)
            'executes in the most simple way
            mConnection.Open()
            Dim mCommand As New SqlClient.SqlCommand
            mCommand.Connection = mConnection
            'insert into [EventLog] (type,[date],source,category,event,[user],computer,[description],data )
            mCommand.CommandText = String.Format("insert into {0} (type,[date],source,category,event,[user],computer,[description],data ) " & _
                     "Values({1},{2},{3},{4},{5},{6},{7},{8},{9})", _
                     TableName, "@type", "getdate()", "@source", "NULL", 1, "@user", "@computer", "@description", "NULL")
            mCommand.Parameters.AddWithValue("@type", typeCode)
            mCommand.Parameters.AddWithValue("@source", Application)
            ' User and computer come from the arguments, not from UserName and Computer. Nothing
            ' becomes NULL rather than suser_sname().
            mCommand.Parameters.AddWithValue("@user", If(CObj(User), DBNull.Value))
            mCommand.Parameters.AddWithValue("@computer", If(CObj(ComputerName), DBNull.Value))
            mCommand.Parameters.AddWithValue("@description", If(CObj(Message), DBNull.Value))
            mCommand.ExecuteNonQuery()
            mConnection.Close()
            mConnection.Dispose()
            End Using
          End If
        End If
      Catch ex As Exception
        Dim eText As String = String.Format("Cannot log to SQL Database {1}{0}Logging: {2}", ControlChars.NewLine,
                                            ex.Message, strMessageText)
        WriteEvent(WriteEventViewer, Application, eText, EventLogEntryType.Error)
      End Try

    Catch ex As Exception
      'Something very bad happened
      Try
        WriteEvent(WriteEventViewer, Application, ex.Message, EventLogEntryType.FailureAudit)
      Catch
      End Try
    End Try
  End Sub
  Public Sub ErrorMessage(ex As Exception)
    fErrorMsg = New frmErrorMsg()
    fErrorMsg.ShowException(ex)
    ' Only the outer exception and its direct inner exception are logged, both as Critical with
    ' stack trace.
    Log(GetExceptionText(ex, "Error: Source = {s} - Message = {m} - Trace = {r}"), EventTypes.Critical, True)
    If ex.InnerException IsNot Nothing Then
      Log(" Inner exception: " & GetExceptionText(ex.InnerException, "Error: Source = {s} - Message = {m} - Trace = {r}"), EventTypes.Critical, True)
    End If
  End Sub

  Private Sub WriteEvent(Write As Boolean, App As String, Text As String, Type As EventLogEntryType)
    ' With Write set to False nothing reaches the event log, so WriteEventViewer also suppresses
    ' the error reports from the other targets.
    If Write Then EventLog.WriteEntry(App, Text, Type)
  End Sub

  ''' <summary>
  ''' Gets the exception text.
  ''' </summary>
  ''' <param name="ex">The ex.</param>
  ''' <param name="Format">The format.</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetExceptionText(ex As Exception, Optional ByVal Format As String = "Error: Source = {s} - Message = {m} - Trace = {r}") As String
    ' A Nothing or blank format gives a fixed text without the stack trace.
    If Not Format Is Nothing AndAlso Format.Trim <> "" Then
      'Return the format
      Dim tMessage As String = Format
      tMessage = tMessage.Replace("{s}", ex.Source)
      tMessage = tMessage.Replace("{m}", ex.Message)
      ' StackTrace is Nothing for an exception that was never thrown, and Replace with Nothing
      ' removes the "{r}" placeholder.
      tMessage = tMessage.Replace("{r}", ex.StackTrace)
      Return tMessage
    End If
    'Return standar formatting
    Return "Error: Source = " & ex.Source & " - Message = " & ex.Message
  End Function
  Private Shared Function FixFolder(Folder As String) As String
    ' Concatenating "" turns Nothing into an empty string, so Trim cannot fail on Nothing.
    Folder &= ""
    Folder = Folder.Trim
    ' An empty folder makes Substring throw here, so callers must pass a non-empty path.
    If Folder.Substring(Folder.Length - 1, 1) <> IO.Path.DirectorySeparatorChar Then Folder &= IO.Path.DirectorySeparatorChar
    Return Folder
  End Function
#End Region
End Class
