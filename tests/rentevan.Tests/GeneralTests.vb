Imports rentevan.Database

''' <summary>
''' The ProgId attribute gives this class the name "rentevan.Tests.Scanner", so CreateObjectX can
''' resolve that name to it. The class needs no members because the test checks only the type of the
''' object it gets back.
''' </summary>
<Runtime.InteropServices.ProgId("rentevan.Tests.Scanner")>
Public Class ScannerObject
End Class

Public Class GeneralTests

  <Fact>
  Public Sub HexByteAndStringConversionsRoundTrip()
    ' Each character becomes two uppercase hex digits, so "Ab" plus a line feed gives 41, 62 and
    ' 0A. The reverse conversions also accept lowercase digits.
    Assert.Equal("41620A", Str2Hex("Ab" & vbLf))
    Assert.Equal("Ab" & vbLf, Hex2Str("41620a"))
    ' Each byte is padded to two digits: 0 gives "00", 10 gives "0A" and 255 gives "FF". A Nothing
    ' array gives an empty string.
    Assert.Equal("000AFF", Byte2Hex(New Byte() {0, 10, 255}))
    Assert.Equal("", Byte2Hex(Nothing))
    Assert.Equal(New Byte() {0, 10, 255}, Hex2Byte("000aFF"))
    Assert.Equal(New Byte() {65, 98}, Str2Byte("Ab"))
    Assert.Equal("Ab", Byte2Str(New Byte() {65, 98}))
    Assert.True(CompareArrays(New Byte() {1, 2}, New Byte() {1, 2}))
    Assert.False(CompareArrays(New Byte() {1, 2}, New Byte() {1, 3}))
    ' Comparing an array with Nothing gives False and does not throw.
    Assert.False(CompareArrays(New Byte() {1}, Nothing))
  End Sub

  <Fact>
  Public Sub CommandProcFindsAnOptionAndItsValue()
    Dim value As String = Nothing
    ' The option name matches whatever its case, and "=" separates it from its value.
    Assert.True(CommandProc("-x /ini=a.ini -y", "INI", value))
    Assert.Equal("a.ini", value)
    ' A name with no slash prefix also matches. The two spaces before the value do not end up in
    ' it.
    Assert.True(CommandProc("ini  b.ini", "ini", value))
    Assert.Equal("b.ini", value)
    ' A longer word that starts with the name, such as "inifile", does not count, and the value is
    ' reset to "" on a miss.
    Assert.False(CommandProc("/inifile c.ini", "ini", value))
    Assert.Equal("", value)
    ' A name inside another word, as in "mini", does not match either.
    Assert.False(CommandProc("/mini:d.ini", "ini", value))
    ' An option with no value still returns True and leaves the value empty.
    Assert.True(CommandProc("/ini", "ini", value))
    Assert.Equal("", value)
  End Sub

  <Fact>
  Public Sub LocateIniFallsBackToTheBareName()
    ' For a file that cannot be found, the name comes back exactly as it was given.
    Assert.Equal("no-such-file.ini", LocateIni("no-such-file.ini"))
  End Sub

  <Fact>
  Public Sub ParseStrKeepsQualifiedSeparators()
    Dim parts() As String = Nothing
    ' The quoted field keeps its quotes and its inner comma. The empty field between the two
    ' commas becomes Nothing, not "".
    ParseStr(",", "a,""b,c"",,d", parts, """")
    Assert.Equal({"a", """b,c""", Nothing, "d"}, parts)
    ' The fifth argument set to True makes "x" split the text as well as "X", so three parts come
    ' back.
    ParseStr("X", "axbXc", parts, , True)
    Assert.Equal({"a", "b", "c"}, parts)
    ' An empty separator returns the whole text as a single element.
    ParseStr("", "whole", parts)
    Assert.Equal({"whole"}, parts)
  End Sub

  <Fact>
  Public Sub CheckdateAcceptsOnlyRealDatesInTheFormat()
    ' Format letters are read whatever their case. Two-digit years go to different centuries: 95
    ' becomes 1995 and 07 becomes 2007.
    Assert.Equal(#12/31/2024#, Checkdate("31/12/2024", "dd/mm/yyyy"))
    Assert.Equal(#2/1/1995#, Checkdate("01.02.95", "DD.MM.YY"))
    Assert.Equal(#2/1/2007#, Checkdate("01.02.07", "dd.mm.yy"))
    ' DBNull is returned for a date that does not exist (2023 is not a leap year), a wrong
    ' separator, month 13 and a year that is not a number.
    Assert.Equal(DBNull.Value, Checkdate("29/02/2023", "dd/mm/yyyy"))
    Assert.Equal(DBNull.Value, Checkdate("31-12-2024", "dd/mm/yyyy"))
    Assert.Equal(DBNull.Value, Checkdate("31/13/2024", "dd/mm/yyyy"))
    Assert.Equal(DBNull.Value, Checkdate("01/02/9x", "dd/mm/yy"))
  End Sub

  <Fact>
  Public Sub DateCheckAndDateFormatNeedAnExactMatch()
    ' The text must match the format exactly, so a one-digit month fails and gives Nothing. With
    ' an array, the formats are tried in turn, and here "dd/MM/yyyy" matches.
    Assert.Equal(#2/29/2024#, DateCheck("2024-02-29", "yyyy-MM-dd").Value)
    Assert.Null(DateCheck("2024-2-29", "yyyy-MM-dd"))
    Assert.Equal(#3/1/2024#, DateCheck("01/03/2024", {"yyyy-MM-dd", "dd/MM/yyyy"}).Value)
    Assert.Equal("20241231", General.DateFormat("31/12/2024", "dd/MM/yyyy", "yyyyMMdd"))
    ' DateFormat returns "" when the input does not match the input format.
    Assert.Equal("", General.DateFormat("2024-12-31", "dd/MM/yyyy", "yyyyMMdd"))
  End Sub

  <Fact>
  Public Sub PasswordBuilderHonoursLengthAndClasses()
    ' The output is random, so the checks repeat 20 times. A character class that is only
    ' sometimes left out can then show up.
    For i As Integer = 1 To 20
      Dim all As String = PasswordBuilder(12, 4)
      ' Length 12, with at least one uppercase letter, lowercase letter, digit and symbol from the
      ' set.
      Assert.Matches("^(?=.*[A-Z])(?=.*[a-z])(?=.*[0-9])(?=.*[!#$%&/()|{}])[A-Za-z0-9!#$%&/()|{}]{12}$", all)
      Assert.Matches("^[A-Z]{6}$", PasswordBuilder(6, 0))
      Assert.Matches("^(?=.*[A-Z])(?=.*[a-z])[A-Za-z]{5}$", PasswordBuilder(5, True, True, False, False))
      ' The Short first argument chooses the overload whose result must hold at least three
      ' digits. Lowercase is off here, and the symbols come only from "@*".
      Dim custom As String = PasswordBuilder(3S, 10, True, False, True, "@*")
      Assert.Matches("^(?=.*[A-Z])(?=.*[@*])[A-Z0-9@*]{10}$", custom)
      Assert.True(custom.Count(AddressOf Char.IsDigit) >= 3)
    Next
  End Sub

  <Fact>
  Public Sub SpellPathTrapIntAndElipsisText()
    ' SpellPath trims the text and adds one backslash. It does not double a backslash already
    ' there and leaves a bare drive such as "C:" as it is. False skips the backslash, and text
    ' that is only blanks comes back unchanged.
    Assert.Equal("C:\dir\", SpellPath(" C:\dir "))
    Assert.Equal("C:\dir\", SpellPath("C:\dir\"))
    Assert.Equal("C:", SpellPath("C:"))
    Assert.Equal("dir", SpellPath(" dir ", False))
    Assert.Equal("  ", SpellPath("  "))
    ' TrapInt clamps the value into the range. When the minimum is above the maximum, as with 10
    ' and 1, it gives 10.
    Assert.Equal(12, TrapInt(15, 1, 12))
    Assert.Equal(1, TrapInt(-5, 1, 12))
    Assert.Equal(10, TrapInt(5, 10, 1))
    ' The ellipsis is added only once, and Nothing stays Nothing.
    Assert.Equal("wait...", ElipsisText("wait"))
    Assert.Equal("wait...", ElipsisText("wait..."))
    Assert.Null(ElipsisText(Nothing))
  End Sub

  <Fact>
  Public Sub FileAppendAddsLines()
    ' GetTempFileName creates an empty file, so both calls append to an existing file, each adding
    ' a CRLF.
    Dim name As String = IO.Path.GetTempFileName()
    FileAppend(name, "one")
    FileAppend(name, "two")
    Assert.Equal("one" & vbCrLf & "two" & vbCrLf, File.ReadAllText(name))
  End Sub

  <Fact>
  Public Sub CreateObjectXMakesTheClassOfAProgId()
    Assert.IsType(Of ScannerObject)(CreateObjectX("rentevan.Tests.Scanner"))
    Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Function() CreateObjectX("No.Such.Thing"))
    ' The error message starts with the ProgId in parentheses, and the inner exception carries the
    ' cause.
    Assert.StartsWith("(No.Such.Thing) - ", ex.Message)
    Assert.NotNull(ex.InnerException)
  End Sub

  <Fact>
  Public Sub AppGivesVersionAndDescription()
    Dim version As Version = GetType(cLog).Assembly.GetName.Version
    Assert.Equal(version, New Version(App.Major, App.Minor, App.Build, App.Revision))
    ' ExecutingAssembly describes the library, while CallingAssembly describes this test assembly.
    Assert.Equal("rentevan - Version=" & version.ToString, GetDescription(AssemblyMode.ExecutingAssembly))
    Assert.Equal("rentevan.Tests - Version=1.0.0.0", GetDescription(AssemblyMode.CallingAssembly))
  End Sub

  ''' <summary>
  ''' The stylesheet's text output is each Doc element's Name followed by a semicolon.
  ''' </summary>
  Private Const Stylesheet As String =
    "<xsl:stylesheet version='1.0' xmlns:xsl='http://www.w3.org/1999/XSL/Transform'>" &
    "<xsl:output method='text'/>" &
    "<xsl:template match='/'><xsl:for-each select='//Doc'><xsl:value-of select='Name'/>;</xsl:for-each></xsl:template>" &
    "</xsl:stylesheet>"

  <Fact>
  Public Sub ApplyTransformFromDataSetAndXml()
    ' A DataSet named "Docs" with a table "Doc" serializes as Docs/Doc/Name elements. This lets
    ' the same stylesheet serve both the DataSet and the string overloads.
    Dim ds As New DataSet("Docs")
    Dim table As DataTable = ds.Tables.Add("Doc")
    table.Columns.Add("Name")
    table.Rows.Add("a.pdf")
    table.Rows.Add("b.pdf")
    Assert.Equal("a.pdf;b.pdf;", XSLReports.ApplyTransform(ds, Stylesheet))
    Assert.Equal("c.tif;", XSLReports.ApplyTransform("<Docs><Doc><Name>c.tif</Name></Doc></Docs>", Stylesheet))
    ' Two root elements are not well-formed XML, so loading them throws an XmlException.
    Assert.ThrowsAny(Of Xml.XmlException)(Function() XSLReports.ApplyTransform("<Doc/><Doc/>", Stylesheet))
  End Sub

  <Fact>
  Public Sub SqlLiteralHelpers()
    ' Spaces and the null character are trimmed, and the apostrophe is doubled inside the quotes.
    ' Text that is only blanks, or Nothing, becomes NULL.
    Assert.Equal("'it''s'", SQLDataAccess.Str2DB("  it's " & vbNullChar))
    Assert.Equal("NULL", SQLDataAccess.Str2DB("   "))
    Assert.Equal("NULL", SQLDataAccess.Str2DB(Nothing))
    Assert.Equal("'2024-01-02T03:04:05'", SQLDataAccess.Date2DB(#1/2/2024 3:04:05 AM#))
    Dim culture As Globalization.CultureInfo = Globalization.CultureInfo.CurrentCulture
    ' The th-TH culture uses the Buddhist calendar. The same result under it shows the date is
    ' written in an invariant form, and the Finally restores the culture for the other tests.
    Globalization.CultureInfo.CurrentCulture = New Globalization.CultureInfo("th-TH")
    Try
      Assert.Equal("'2024-01-02T03:04:05'", SQLDataAccess.Date2DB(#1/2/2024 3:04:05 AM#))
    Finally
      Globalization.CultureInfo.CurrentCulture = culture
    End Try
    Assert.Equal("NULL", SQLDataAccess.Date2DB(Date.MinValue))
    Assert.Equal("NULL", SQLDataAccess.Date2DB(New Date?()))
    Assert.Equal("1", SQLDataAccess.Bit2DB(True))
    Assert.Equal("0", SQLDataAccess.Bit2DB(False))
    ' The bytes become a 0x literal of uppercase hex, and an empty array becomes NULL.
    Assert.Equal("0x01AB", SQLDataAccess.Binary2DB(New Byte() {1, 171}))
    Assert.Equal("NULL", SQLDataAccess.Binary2DB(New Byte() {}))
  End Sub

  <Fact>
  Public Sub DataSetHelpersLookAtTheFirstTable()
    Dim ds As New DataSet
    Assert.True(SQLDataAccess.IsEmptyDataset(ds))
    Assert.Equal(0, SQLDataAccess.RowCount(Nothing))
    Dim table As DataTable = ds.Tables.Add("Doc")
    table.Columns.Add("Pages", GetType(Integer))
    ' A row in the second table does not make the DataSet non-empty, because only the first table
    ' is looked at.
    ds.Tables.Add("Second").Columns.Add("X")
    ds.Tables(1).Rows.Add("x")
    Assert.True(SQLDataAccess.IsEmptyDataset(ds))
    For pages As Integer = 1 To 4
      table.Rows.Add(pages)
    Next
    Assert.False(SQLDataAccess.IsEmptyDataset(ds))
    Assert.Equal(4, SQLDataAccess.RowCount(ds))
    ' The filter applies to the first table. The second table is kept but has no rows, and an
    ' empty filter keeps every row.
    Dim selected As DataSet = SQLDataAccess.SelectRows(ds, "Pages > 2")
    Assert.Equal({3, 4}, selected.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))))
    Assert.Equal(0, selected.Tables(1).Rows.Count)
    Assert.Equal(4, SQLDataAccess.RowCount(SQLDataAccess.SelectRows(ds, "")))
  End Sub

  <Fact>
  Public Sub CreateParameterTurnsNothingIntoNullOnlyWhenNullable()
    ' With nullable set to True, Nothing becomes DBNull. With it False, Nothing stays Nothing.
    Dim p As SqlClient.SqlParameter = SQLDataAccess.CreateParameter("@name", SqlDbType.NVarChar, 50, ParameterDirection.Input, True, Nothing)
    Assert.Equal("@name", p.ParameterName)
    Assert.Equal(SqlDbType.NVarChar, p.SqlDbType)
    Assert.Equal(50, p.Size)
    Assert.Equal(DBNull.Value, p.Value)
    Assert.Null(SQLDataAccess.CreateParameter("@n", SqlDbType.Int, 4, ParameterDirection.Output, False, Nothing).Value)
    ' This overload takes precision 10 and scale 2 after the size.
    Dim d As SqlClient.SqlParameter = SQLDataAccess.CreateParameter("@d", SqlDbType.Decimal, 9, 10, 2, ParameterDirection.Input, False, 1.5D)
    Assert.Equal(CByte(10), d.Precision)
    Assert.Equal(CByte(2), d.Scale)
    Assert.Equal(1.5D, d.Value)
  End Sub

End Class
