''' <summary>
''' These tests exercise cLog's file, console, event log and callback targets, and its trimming and
''' purging of log files. Each test builds its log through FileLog, which points it at a temp folder
''' of the test's own. The checks then read the written lines back. The ErrorMessage test shows its
''' modal form through Drive, which runs the step that inspects and closes the form while that form
''' is open.
''' </summary>
Public Class LogTests

  ''' <summary>
  ''' xUnit makes a new instance for each test, so each test gets a new Guid-named folder. Files
  ''' from one test cannot change another test's folder listing.
  ''' </summary>
  Private ReadOnly folder As String = Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "logtests", Guid.NewGuid.ToString("N"))).FullName

  Private Function FileLog(ByVal name As String) As cLog
    Return New cLog With {.Application = "Tester", .LogPath = folder, .LogFileName = name}
  End Function

  Private Function LinesOf(ByVal name As String) As String()
    Return File.ReadAllLines(IO.Path.Combine(folder, name))
  End Function

  ''' <summary>
  ''' A line holds the timestamp, the application padded to 15, the type's first letter and the
  ''' message.
  ''' </summary>
  <Fact>
  Public Sub FileLineHasTimestampApplicationTypeAndMessage()
    ' When no type is given the entry is Info, written as "I".
    Dim log As cLog = FileLog("app.log")
    log.Log("disk almost full", cLog.EventTypes.Warning)
    log.Log("started")
    Dim lines As String() = LinesOf("app.log")
    ' "Tester" has six characters, so padding to 15 adds nine spaces. With the separating space,
    ' that makes the ten spaces in the pattern.
    Assert.Matches("^\d{8} \d{6}          Tester W disk almost full$", lines(0))
    Assert.Matches("^\d{8} \d{6}          Tester I started$", lines(1))
  End Sub

  <Fact>
  Public Sub DailyLogWritesToADatedFile()
    Dim log As cLog = FileLog("trace.txt")
    ' With DailyLog set, the file name gets a date. "trace.txt" becomes "trace-" plus yyyyMMdd
    ' plus ".log".
    log.DailyLog = True
    Dim culture As Globalization.CultureInfo = Globalization.CultureInfo.CurrentCulture
    ' th-TH would give a Buddhist-calendar year. The expected name uses the invariant culture, so
    ' a match shows the date is not formatted with the current culture.
    Globalization.CultureInfo.CurrentCulture = New Globalization.CultureInfo("th-TH")
    Try
      log.Log("dated")
    Finally
      Globalization.CultureInfo.CurrentCulture = culture
    End Try
    Dim name As String = "trace-" & Date.Now.ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture) & ".log"
    Assert.Equal(name, log.LogFileName)
    Assert.EndsWith(" I dated", LinesOf(name)(0))
  End Sub

  ''' <summary>
  ''' With TrimFileSize 2 KB and TrimRatio 50 a log past 2 KB keeps its last 1024 bytes, as text;
  ''' the next entry, under 2 KB, is appended.
  ''' </summary>
  <Fact>
  Public Sub LongLogIsTrimmedOnceToItsTextTail()
    ' Each line is 34 characters of prefix, 48 x's and a line feed, 83 bytes in all. Thirty-six
    ' lines make 2988 bytes, over the 2048-byte limit.
    File.WriteAllText(IO.Path.Combine(folder, "trim.log"), String.Concat(Enumerable.Repeat("20240101 000000          Tester I " & New String("x"c, 48) & vbLf, 36)))
    Dim log As cLog = FileLog("trim.log")
    log.TrimFileSize = 2
    log.TrimRatio = 50
    log.Log("first after")
    Dim lines As String() = LinesOf("trim.log")
    Assert.True(New FileInfo(IO.Path.Combine(folder, "trim.log")).Length < 1024 + 100)
    ' The new entry is written first, and the "Log file trimmed." note is the last line.
    Assert.Matches("^\d{8} \d{6}          Tester I first after$", lines(lines.Length - 2))
    Assert.EndsWith(" I Log file trimmed.", lines.Last)
    ' The kept tail starts at a byte offset, so its first line may be cut, and it is skipped.
    Assert.All(lines.Skip(1), Sub(l) Assert.Matches("^\d{8} \d{6}          Tester I ", l))
    Assert.DoesNotContain(vbNullChar, String.Join("", lines))
    ' The file is now under 2 KB, so this entry adds exactly one line without another trim.
    log.Log("second after")
    Dim appended As String() = LinesOf("trim.log")
    Assert.Equal(lines.Length + 1, appended.Length)
    Assert.EndsWith(" I second after", appended.Last)
  End Sub

  <Fact>
  Public Sub TrimLogOnAnEmptyLogLetsTheNextEntryIn()
    File.WriteAllText(IO.Path.Combine(folder, "empty.log"), "")
    Dim log As cLog = FileLog("empty.log")
    ' An empty file gives False, and the next entry is still written, as the only line.
    Assert.False(log.TrimLog())
    log.Log("after the check")
    Assert.EndsWith(" I after the check", LinesOf("empty.log").Single)
  End Sub

  ''' <summary>
  ''' Without LogPath the log goes to the program's folder (rentevan.dll's where the test host has no
  ''' entry assembly) and is trimmed there; FullLogPath splits at the platform's separator.
  ''' </summary>
  <Fact>
  Public Sub FoldersSplitAndJoinAtThePlatformSeparator()
    Dim programFolder As String = IO.Path.GetDirectoryName(If(Reflection.Assembly.GetEntryAssembly(), GetType(cLog).Assembly).Location)
    Dim path As String = IO.Path.Combine(programFolder, Guid.NewGuid.ToString("N") & ".log")
    ' 3001 bytes is over 2 KB, so the first entry here trims the file.
    File.WriteAllText(path, New String("x"c, 3000) & vbLf)
    Try
      Dim log As New cLog With {.LogFileName = IO.Path.GetFileName(path), .TrimFileSize = 2, .TrimRatio = 50}
      log.Log("in the program folder")
      Assert.Equal(path, log.FullLogPath)
      Assert.EndsWith(" I Log file trimmed.", File.ReadAllLines(path).Last)
    Finally
      File.Delete(path)
    End Try
    Dim full As cLog = FileLog("unused.log")
    ' Setting FullLogPath replaces both the folder and the file name, so "unused.log" is never
    ' written.
    full.FullLogPath = IO.Path.Combine(folder, "slash.log")
    Assert.Equal(IO.Path.Combine(folder, "slash.log"), full.FullLogPath)
    full.Log("through the full path")
    Assert.EndsWith(" I through the full path", LinesOf("slash.log").Single)
  End Sub

  <Fact>
  Public Sub PurgeFilesByAgeDeletesOnlyOldDatedFiles()
    Dim log As cLog = FileLog("app.log")
    log.DailyLog = True
    log.DateFormat = "yyyy-MM-dd"
    log.Log("today")
    ' With age 1, the 2020 file of the same base name goes. Yesterday's file stays, and so does
    ' the file of another base name.
    File.WriteAllText(IO.Path.Combine(folder, "app-20200101.log"), "old")
    File.WriteAllText(IO.Path.Combine(folder, "app-" & Date.Now.AddDays(-1).ToString("yyyyMMdd") & ".log"), "yesterday")
    File.WriteAllText(IO.Path.Combine(folder, "other-20200101.log"), "another log")
    log.PurgeFilesByAge(1)
    Assert.Equal({"app-" & Date.Now.AddDays(-1).ToString("yyyyMMdd") & ".log", log.LogFileName, "other-20200101.log"},
                 Directory.GetFiles(folder).Select(Function(f) IO.Path.GetFileName(f)).OrderBy(Function(f) f).ToArray)
    ' The deletion is noted in the current log file.
    Assert.Contains("Log file was deleted", File.ReadAllText(IO.Path.Combine(folder, log.LogFileName)))
  End Sub

  <Fact>
  Public Sub PurgeFilesByCountKeepsTheNewest()
    Dim log As cLog = FileLog("app.log")
    log.DailyLog = True
    ' With three old dated files and today's file, a count of 2 keeps the newest two: 20200103 and
    ' today's.
    For Each day As String In {"20200101", "20200102", "20200103"}
      File.WriteAllText(IO.Path.Combine(folder, "app-" & day & ".log"), day)
    Next
    log.Log("today")
    log.PurgeFilesByCount(2)
    Assert.Equal({"app-20200103.log", log.LogFileName},
                 Directory.GetFiles(folder).Select(Function(f) IO.Path.GetFileName(f)).OrderBy(Function(f) f).ToArray)
  End Sub

  <Fact>
  Public Sub ConsoleTargetAndSaveLogFunctionGetTheEntry()
    Dim log As cLog = FileLog("unused.log")
    ' The Console target writes the line to Console.Out instead of the file. The Finally restores
    ' the real writer.
    log.LogTarget = cLog.LogTargets.Console
    Dim saved As New List(Of String)
    ' SaveLogFunction also receives the message, the type name and the application.
    log.SaveLogFunction = Sub(message, type, application) saved.Add(message & "|" & type.ToString & "|" & application)
    Dim out As New StringWriter
    Dim previous As TextWriter = Console.Out
    Console.SetOut(out)
    Try
      log.Log("to console", cLog.EventTypes.Audit)
    Finally
      Console.SetOut(previous)
    End Try
    Assert.Matches("^\d{8} \d{6}          Tester A to console\r?\n$", out.ToString)
    Assert.Equal({"to console|Audit|Tester"}, saved)
    Assert.False(File.Exists(IO.Path.Combine(folder, "unused.log")))
  End Sub

  ''' <summary>
  ''' MONO_EVENTLOG_TYPE=local:folder makes Mono's event log keep each entry as a file.
  ''' </summary>
  <Fact>
  Public Sub EventLogTargetWritesAnEntry()
    ' The variable is cleared in the Finally so later code does not pick it up.
    Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & folder)
    Try
      Dim log As cLog = FileLog("unused.log")
      log.LogTarget = cLog.LogTargets.EventLog
      log.Log("to the event log", cLog.EventTypes.Warning)
      log.Log("audited", cLog.EventTypes.Audit)
      log.Log("audited too", cLog.EventTypes.Audit, "jose", "other-pc")
    Finally
      Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", Nothing)
    End Try
    Dim entries As String() = Directory.GetFiles(folder, "*.log", SearchOption.AllDirectories)
    ' The last line of each entry file is its message. All three entries arrive, including both
    ' Audit entries.
    Assert.Equal({"audited", "audited too", "to the event log"}, entries.Select(Function(f) File.ReadAllLines(f).Last).OrderBy(Function(m) m))
  End Sub

  ''' <summary>
  ''' ErrorMessage shows frmErrorMsg and logs the exception and its inner one as Critical.
  ''' </summary>
  <Fact>
  Public Sub ErrorMessageShowsDetailsCopiesAndLogs()
    Dim log As cLog = FileLog("errors.log")
    Dim ex As New InvalidOperationException("outer failed", New IOException("inner failed"))
    ' Drive runs the step while the modal form is open. btnClose ends the form, so Drive finds no
    ' form left open.
    Drive(Sub() log.ErrorMessage(ex),
          Sub()
            Dim form As Form = TopForm("frmErrorMsg")
            ' The label ends with the outer and inner messages joined by " - ".
            Assert.EndsWith("outer failed - inner failed", Ctl(Of Label)(form, "lblErrMsg").Text)
            Click(form, "btnDetails")
            Dim details As TextBox = Ctl(Of TextBox)(form, "txtDetails")
            Assert.True(details.Visible)
            Assert.Contains("Message: outer failed", details.Text)
            ' The inner exception's block follows the outer one, and its Source line is empty
            ' here.
            Assert.Matches("--- Inner Exception ---\r?\nSource: \r?\nMessage: inner failed", details.Text)
            Click(form, "btnCopy")
            Assert.Equal(details.Text, Clipboard.GetText)
            Click(form, "btnClose")
          End Sub)
    Dim lines As String() = LinesOf("errors.log")
    ' Two Critical lines: the outer exception and then its inner one.
    Assert.Equal(2, lines.Length)
    Assert.Contains(" C Error: Source =  - Message = outer failed", lines(0))
    Assert.Contains(" C  Inner exception: Error: Source =  - Message = inner failed", lines(1))
  End Sub

End Class
