' SQL Server stand-in: not SQL Server, but a small program for tests and tries under Mono. It
' listens on 127.0.0.1 at the port given on its command line and speaks the part of the TDS
' protocol that Mono's SqlClient uses: PRELOGIN without encryption, LOGIN7 (any SQL login is
' accepted), SQL batches and sp_executesql calls. Every statement goes to SQLite, with the SQL
' Server functions getdate and suser_sname added, isnull( read as SQLite's ifnull( (SQLite
' takes ISNULL for its own keyword), 0x literals read as blobs, and the text columns of CREATE
' TABLE compared without regard to case, as SQL Server's default collation does.
'
' Usage: mono SqlServerStub.exe PORT [DATABASE-FILE]     (no file: an in-memory database)
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Mono.Data.Sqlite

Module SqlServerStub

  ''' <summary>
  ''' One SQLite connection serves every client, one statement batch at a time.
  ''' </summary>
  Friend Database As SqliteConnection
  Friend ReadOnly DatabaseLock As New Object
  ''' <summary>
  ''' The login of the client whose batch runs now, for suser_sname().
  ''' </summary>
  Friend CurrentLogin As String = ""

  Sub Main(ByVal args() As String)
    If args.Length < 1 Then
      Console.Error.WriteLine("usage: mono SqlServerStub.exe PORT [DATABASE-FILE]")
      Environment.Exit(2)
    End If
    SqliteFunction.RegisterFunction(GetType(GetDateFunction))
    SqliteFunction.RegisterFunction(GetType(SUserSNameFunction))
    Database = New SqliteConnection("Data Source=" & If(args.Length > 1, args(1), ":memory:"))
    Database.Open()
    Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
    listener.Start()
    Console.WriteLine("SQL Server stand-in listening on 127.0.0.1," & args(0))
    Do
      Dim session As New TdsSession(listener.AcceptTcpClient())
      Call New Thread(AddressOf session.Run) With {.IsBackground = True}.Start()
    Loop
  End Sub

End Module

<SqliteFunction(Name:="getdate", Arguments:=0, FuncType:=FunctionType.Scalar)>
Public Class GetDateFunction
  Inherits SqliteFunction
  Public Overrides Function Invoke(ByVal args() As Object) As Object
    Return Date.Now.ToString("yyyy-MM-dd HH:mm:ss.fff")
  End Function
End Class

<SqliteFunction(Name:="suser_sname", Arguments:=0, FuncType:=FunctionType.Scalar)>
Public Class SUserSNameFunction
  Inherits SqliteFunction
  Public Overrides Function Invoke(ByVal args() As Object) As Object
    Return CurrentLogin
  End Function
End Class

''' <summary>
''' One client connection: reads TDS messages and answers each with a token stream.
''' </summary>
Public Class TdsSession

  Private Const PreLogin As Byte = 18, Login7 As Byte = 16, SqlBatch As Byte = 1, Rpc As Byte = 3, Attention As Byte = 6
  Private Const DoneMore As Short = 1, DoneError As Short = 2, DoneCount As Short = &H10, DoneAttention As Short = &H20
  ''' <summary>
  ''' Latin1_General, case-insensitive: LCID 1033 with its comparison flags and sort id.
  ''' </summary>
  Private Shared ReadOnly Collation() As Byte = {&H9, &H4, &HD0, &H0, &H34}

  Private ReadOnly client As TcpClient
  Private stream As NetworkStream
  Private packetSize As Integer = 4096
  Private login As String = ""

  Public Sub New(ByVal client As TcpClient)
    Me.client = client
  End Sub

  Public Sub Run()
    Try
      stream = client.GetStream()
      Dim type As Byte
      Dim message() As Byte = Nothing
      Do While ReadMessage(type, message)
        Dim r As New BinaryReader(New MemoryStream(message), Encoding.Unicode)
        Select Case type
          Case PreLogin
            Send(PreLoginAnswer())
          Case Login7
            Send(LoginAnswer(r))
          Case SqlBatch
            SkipAllHeaders(r)
            Send(Execute(Encoding.Unicode.GetString(r.ReadBytes(message.Length)), New Dictionary(Of String, Object), False))
          Case Rpc
            Send(ExecuteRpc(r))
          Case Attention
            Dim t As New Tokens
            t.Done(&HFD, DoneAttention, 0, 0)
            Send(t)
        End Select
      Loop
    Catch ex As Exception
      ' A client that goes away, or sends what the stand-in cannot read, loses its connection.
      If Not TypeOf ex Is IOException Then Console.Error.WriteLine(ex.Message)
    Finally
      client.Close()
    End Try
  End Sub

  ''' <summary>
  ''' Reads the packets of one message; False when the client has gone.
  ''' </summary>
  Private Function ReadMessage(ByRef type As Byte, ByRef message() As Byte) As Boolean
    Dim body As New MemoryStream
    Dim header(7) As Byte
    Do
      If Not ReadExactly(header) Then Return False
      type = header(0)
      Dim data((header(2) * 256 + header(3)) - 9) As Byte
      If Not ReadExactly(data) Then Return False
      body.Write(data, 0, data.Length)
    Loop Until (header(1) And 1) = 1
    message = body.ToArray()
    Return True
  End Function

  Private Function ReadExactly(ByVal buffer() As Byte) As Boolean
    Dim done As Integer
    Do While done < buffer.Length
      Dim n As Integer = stream.Read(buffer, done, buffer.Length - done)
      If n = 0 Then Return False
      done += n
    Loop
    Return True
  End Function

  ''' <summary>
  ''' Sends a tabular result (type 4), cut into packets of the negotiated size.
  ''' </summary>
  Private Sub Send(ByVal t As Tokens)
    Dim data() As Byte = t.ToArray()
    Dim offset As Integer
    Dim packetId As Byte = 1
    Do
      Dim size As Integer = Math.Min(packetSize - 8, data.Length - offset)
      Dim last As Boolean = offset + size = data.Length
      Dim total As Integer = size + 8
      stream.Write({4, If(last, CByte(1), CByte(0)), CByte(total >> 8), CByte(total And 255), 0, 0, packetId, 0}, 0, 8)
      stream.Write(data, offset, size)
      offset += size
      packetId = CByte((packetId + 1) And 255)
      If last Then Exit Do
    Loop
  End Sub

  ''' <summary>
  ''' Version 15.0, no encryption (so no TLS follows), no instance check failure, no MARS.
  ''' </summary>
  Private Function PreLoginAnswer() As Tokens
    Dim t As New Tokens
    Dim options()() As Byte = {New Byte() {15, 0, 7, 208, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0}}
    Dim ids() As Byte = {0, 1, 2, 4}
    Dim offset As Integer = options.Length * 5 + 1
    For i As Integer = 0 To options.Length - 1
      t.Bytes(ids(i), CByte(offset >> 8), CByte(offset And 255), 0, CByte(options(i).Length))
      offset += options(i).Length
    Next
    t.Bytes(&HFF)
    For Each o As Byte() In options
      t.Bytes(o)
    Next
    Return t
  End Function

  ''' <summary>
  ''' Takes the login's user name and packet size; answers with the database, collation and packet
  ''' size changes and LOGINACK for TDS 7.4.
  ''' </summary>
  Private Function LoginAnswer(ByVal r As BinaryReader) As Tokens
    r.BaseStream.Position = 8
    packetSize = Math.Max(512, Math.Min(32767, r.ReadInt32()))
    r.BaseStream.Position = 40
    Dim userOffset As Integer = r.ReadUInt16(), userLength As Integer = r.ReadUInt16()
    r.BaseStream.Position = userOffset
    login = New String(r.ReadChars(userLength))
    Dim t As New Tokens
    t.EnvChange(1, t.BVarChar("master"), t.BVarChar("master"))
    t.EnvChange(7, t.BVarByte(Collation), t.BVarByte({}))
    t.EnvChange(4, t.BVarChar(packetSize.ToString), t.BVarChar("4096"))
    Dim program() As Byte = t.BVarChar("SQL Server stand-in")
    t.Bytes(&HAD)
    t.Short(CShort(1 + 4 + program.Length + 4))
    t.Bytes(1, &H74, 0, 0, 4)
    t.Bytes(program)
    t.Bytes(15, 0, 7, 208)
    t.Done(&HFD, 0, 0, 0)
    Return t
  End Function

  Private Sub SkipAllHeaders(ByVal r As BinaryReader)
    r.BaseStream.Position = r.ReadInt32()
  End Sub

  ''' <summary>
  ''' An RPC call of sp_executesql: the statement, its parameter declarations, then the values.
  ''' </summary>
  Private Function ExecuteRpc(ByVal r As BinaryReader) As Tokens
    SkipAllHeaders(r)
    Dim nameLength As Integer = r.ReadUInt16()
    Dim procedure As String = If(nameLength = &HFFFF, "#" & r.ReadUInt16(), New String(r.ReadChars(nameLength)))
    r.ReadUInt16()
    Dim values As New List(Of KeyValuePair(Of String, Object))
    Try
      Do While r.BaseStream.Position < r.BaseStream.Length
        Dim name As New String(r.ReadChars(r.ReadByte()))
        r.ReadByte()
        values.Add(New KeyValuePair(Of String, Object)(name, ReadValue(r)))
      Loop
      If procedure <> "#10" AndAlso Not procedure.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
        Throw New NotSupportedException("Could not find stored procedure '" & procedure & "'.")
      End If
    Catch ex As Exception
      Dim t As New Tokens
      t.ErrorMessage(ex.Message)
      t.Done(&HFE, DoneError, 0, 0)
      Return t
    End Try
    Dim parameters As New Dictionary(Of String, Object)
    For i As Integer = 2 To values.Count - 1
      parameters(values(i).Key) = values(i).Value
    Next
    Return Execute(CStr(values(0).Value), parameters, True)
  End Function

  ''' <summary>
  ''' Reads one parameter's TYPE_INFO and value, for the types SqlClient sends.
  ''' </summary>
  Private Function ReadValue(ByVal r As BinaryReader) As Object
    Dim type As Byte = r.ReadByte()
    Select Case type
      Case &H26, &H68, &H6D, &H6E, &H6F ' INTN, BITN, FLTN, MONEYN, DATETIMN
        r.ReadByte()
        Dim b() As Byte = r.ReadBytes(r.ReadByte())
        If b.Length = 0 Then Return DBNull.Value
        Select Case type
          Case &H26
            Return If(b.Length = 1, b(0), If(b.Length = 2, BitConverter.ToInt16(b, 0), If(b.Length = 4, BitConverter.ToInt32(b, 0), CObj(BitConverter.ToInt64(b, 0)))))
          Case &H68
            Return b(0) <> 0
          Case &H6D
            Return If(b.Length = 4, BitConverter.ToSingle(b, 0), BitConverter.ToDouble(b, 0))
          Case &H6E
            Return If(b.Length = 4, BitConverter.ToInt32(b, 0), (CLng(BitConverter.ToInt32(b, 0)) << 32) Or BitConverter.ToUInt32(b, 4)) / 10000D
          Case Else
            If b.Length = 4 Then Return New Date(1900, 1, 1).AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
            Return New Date(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(BitConverter.ToUInt32(b, 4) * 10 / 3)
        End Select
      Case &H6A, &H6C ' DECIMALN, NUMERICN
        r.ReadBytes(2)
        Dim scale As Byte = r.ReadByte()
        Dim b() As Byte = r.ReadBytes(r.ReadByte())
        If b.Length = 0 Then Return DBNull.Value
        Dim magnitude(15) As Byte
        Array.Copy(b, 1, magnitude, 0, b.Length - 1)
        Return New Decimal(BitConverter.ToInt32(magnitude, 0), BitConverter.ToInt32(magnitude, 4), BitConverter.ToInt32(magnitude, 8), b(0) = 0, scale)
      Case &H24 ' GUID
        r.ReadByte()
        Dim b() As Byte = r.ReadBytes(r.ReadByte())
        Return If(b.Length = 0, DBNull.Value, CObj(New Guid(b)))
      Case &HE7, &HEF, &HA7, &HAF, &HA5, &HAD ' NVARCHAR, NCHAR, VARCHAR, CHAR, VARBINARY, BINARY
        Dim maxLength As Integer = r.ReadUInt16()
        If type <> &HA5 AndAlso type <> &HAD Then r.ReadBytes(5)
        Dim b() As Byte
        If maxLength = &HFFFF Then
          b = ReadPartlyLengthPrefixed(r)
        Else
          Dim length As Integer = r.ReadUInt16()
          b = If(length = &HFFFF, Nothing, r.ReadBytes(length))
        End If
        Return Decode(type, b)
      Case &H23, &H63, &H22 ' TEXT, NTEXT, IMAGE
        r.ReadInt32()
        If type <> &H22 Then r.ReadBytes(5)
        Dim length As Integer = r.ReadInt32()
        Return Decode(type, If(length = -1, Nothing, r.ReadBytes(length)))
      Case Else
        Throw New NotSupportedException("The stand-in does not take parameters of TDS type 0x" & Hex(type) & ".")
    End Select
  End Function

  Private Function ReadPartlyLengthPrefixed(ByVal r As BinaryReader) As Byte()
    If r.ReadUInt64() = ULong.MaxValue Then Return Nothing
    Dim data As New MemoryStream
    Do
      Dim chunk As Integer = r.ReadInt32()
      If chunk = 0 Then Return data.ToArray()
      data.Write(r.ReadBytes(chunk), 0, chunk)
    Loop
  End Function

  Private Function Decode(ByVal type As Byte, ByVal b() As Byte) As Object
    If b Is Nothing Then Return DBNull.Value
    Select Case type
      Case &HE7, &HEF, &H63
        Return Encoding.Unicode.GetString(b)
      Case &HA7, &HAF, &H23
        Return Encoding.GetEncoding(1252).GetString(b)
      Case Else
        Return b
    End Select
  End Function

  ''' <summary>
  ''' Runs a batch on SQLite: each result set as COLMETADATA, ROWs and a DONE with its row count,
  ''' then a final DONE with the rows changed, or an ERROR for a failure.
  ''' </summary>
  Private Function Execute(ByVal sql As String, ByVal parameters As Dictionary(Of String, Object), ByVal inProcedure As Boolean) As Tokens
    Dim t As New Tokens
    Dim statementDone As Byte = If(inProcedure, CByte(&HFF), CByte(&HFD))
    Dim status As Short = 0
    Dim changed As Long = -1
    SyncLock DatabaseLock
      CurrentLogin = login
      Try
        Using command As New SqliteCommand(ForSqlite(sql), Database)
          For Each p As KeyValuePair(Of String, Object) In parameters
            command.Parameters.AddWithValue(p.Key, p.Value)
          Next
          Using reader As SqliteDataReader = command.ExecuteReader()
            Do
              If reader.FieldCount > 0 Then t.Done(statementDone, DoneMore Or DoneCount, &HC1, WriteResultSet(t, reader))
            Loop While reader.NextResult()
            changed = reader.RecordsAffected
          End Using
        End Using
      Catch ex As Exception
        t.ErrorMessage(ex.Message)
        status = DoneError
      End Try
    End SyncLock
    If changed >= 0 Then status = status Or DoneCount
    If inProcedure Then
      t.Done(&HFF, status Or DoneMore, 0, Math.Max(changed, 0))
      t.Bytes(&H79)
      t.Int(0)
      t.Done(&HFE, status And DoneError, 0, 0)
    Else
      t.Done(&HFD, status, 0, Math.Max(changed, 0))
    End If
    Return t
  End Function

  ''' <summary>
  ''' isnull( becomes ifnull(; 0x01FF outside quotes becomes X'01FF', which SQLite takes for bytes
  ''' and not for a number; a char, varchar, nchar, nvarchar, text or ntext column that CREATE
  ''' TABLE declares gets COLLATE NOCASE.
  ''' </summary>
  Private Shared Function ForSqlite(ByVal sql As String) As String
    Const options As RegularExpressions.RegexOptions = RegularExpressions.RegexOptions.IgnoreCase
    sql = RegularExpressions.Regex.Replace(sql, "\bisnull\s*\(", "ifnull(", options)
    sql = RegularExpressions.Regex.Replace(sql, "'(?:[^']|'')*'|\b0x([0-9a-f]*)\b",
                                           Function(m) If(m.Groups(1).Success, "X'" & m.Groups(1).Value & "'", m.Value), options)
    Return RegularExpressions.Regex.Replace(sql, "\bCREATE\s+TABLE\b[^;]*",
                                            Function(m) RegularExpressions.Regex.Replace(m.Value, "[(,]\s*(?:\[[^\]]*\]|\w+)\s+n?(?:(?:var)?char|text)\b(?:\s*\(\s*\d+\s*\))?", "$0 COLLATE NOCASE", options), options)
  End Function

  Private Enum Kind
    Bit
    Int
    BigInt
    Float
    DateTime
    Binary
    Text
  End Enum

  ''' <summary>
  ''' Writes one result set and returns its row count. Column types come from SQLite's declared or
  ''' value types; text and binary columns longer than 8000 bytes go as (max) types.
  ''' </summary>
  Private Function WriteResultSet(ByVal t As Tokens, ByVal reader As SqliteDataReader) As Long
    Dim count As Integer = reader.FieldCount
    Dim kinds(count - 1) As Kind
    For i As Integer = 0 To count - 1
      Select Case Type.GetTypeCode(reader.GetFieldType(i))
        Case TypeCode.Boolean : kinds(i) = Kind.Bit
        Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.Int32 : kinds(i) = Kind.Int
        Case TypeCode.Int64 : kinds(i) = Kind.BigInt
        Case TypeCode.Single, TypeCode.Double, TypeCode.Decimal : kinds(i) = Kind.Float
        Case TypeCode.DateTime : kinds(i) = Kind.DateTime
        Case Else : kinds(i) = If(reader.GetFieldType(i) Is GetType(Byte()), Kind.Binary, Kind.Text)
      End Select
    Next
    Dim rows As New List(Of Object())
    Dim isMax(count - 1) As Boolean
    Do While reader.Read()
      Dim row(count - 1) As Object
      For i As Integer = 0 To count - 1
        row(i) = reader.GetValue(i)
        If TypeOf row(i) Is DBNull Then Continue For
        Select Case kinds(i)
          Case Kind.Text : row(i) = Encoding.Unicode.GetBytes(Convert.ToString(row(i), Globalization.CultureInfo.InvariantCulture))
          Case Kind.Binary : If Not TypeOf row(i) Is Byte() Then row(i) = Encoding.UTF8.GetBytes(row(i).ToString())
        End Select
        If TypeOf row(i) Is Byte() AndAlso DirectCast(row(i), Byte()).Length > 8000 Then isMax(i) = True
      Next
      rows.Add(row)
    Loop
    t.Bytes(&H81)
    t.Short(CShort(count))
    For i As Integer = 0 To count - 1
      t.Int(0)
      t.Short(1)
      Select Case kinds(i)
        Case Kind.Bit : t.Bytes(&H68, 1)
        Case Kind.Int : t.Bytes(&H26, 4)
        Case Kind.BigInt : t.Bytes(&H26, 8)
        Case Kind.Float : t.Bytes(&H6D, 8)
        Case Kind.DateTime : t.Bytes(&H6F, 8)
        Case Kind.Binary : t.Bytes(&HA5) : t.Short(If(isMax(i), -1S, 8000S))
        Case Kind.Text : t.Bytes(&HE7) : t.Short(If(isMax(i), -1S, 8000S)) : t.Bytes(Collation)
      End Select
      t.Bytes(t.BVarChar(reader.GetName(i)))
    Next
    For Each row As Object() In rows
      t.Bytes(&HD1)
      For i As Integer = 0 To count - 1
        WriteValue(t, kinds(i), isMax(i), row(i))
      Next
    Next
    Return rows.Count
  End Function

  Private Sub WriteValue(ByVal t As Tokens, ByVal kind As Kind, ByVal isMax As Boolean, ByVal value As Object)
    Dim isNull As Boolean = TypeOf value Is DBNull
    Select Case kind
      Case Kind.Bit, Kind.Int, Kind.BigInt, Kind.Float, Kind.DateTime
        If isNull Then
          t.Bytes(0)
        ElseIf kind = Kind.Bit Then
          t.Bytes(1, If(CBool(value), CByte(1), CByte(0)))
        ElseIf kind = Kind.Int Then
          t.Bytes(4) : t.Int(Convert.ToInt32(value))
        ElseIf kind = Kind.BigInt Then
          t.Bytes(8) : t.Bytes(BitConverter.GetBytes(Convert.ToInt64(value)))
        ElseIf kind = Kind.Float Then
          t.Bytes(8) : t.Bytes(BitConverter.GetBytes(Convert.ToDouble(value)))
        Else
          Dim since1900 As TimeSpan = CDate(value) - New Date(1900, 1, 1)
          t.Bytes(8) : t.Int(since1900.Days)
          t.Int(CInt(Math.Round((since1900 - TimeSpan.FromDays(since1900.Days)).TotalMilliseconds * 3 / 10)))
        End If
      Case Else
        Dim b() As Byte = If(isNull, Nothing, DirectCast(value, Byte()))
        If Not isMax Then
          If isNull Then t.Short(-1S) Else t.Short(CShort(b.Length)) : t.Bytes(b)
        ElseIf isNull Then
          t.Bytes(BitConverter.GetBytes(ULong.MaxValue))
        Else
          t.Bytes(BitConverter.GetBytes(CLng(b.Length)))
          t.Int(b.Length) : t.Bytes(b) : t.Int(0)
        End If
    End Select
  End Sub

End Class

''' <summary>
''' A token stream under construction, little-endian as TDS wants.
''' </summary>
Public Class Tokens
  Private ReadOnly data As New MemoryStream

  Public Sub Bytes(ByVal ParamArray b() As Byte)
    data.Write(b, 0, b.Length)
  End Sub

  Public Sub [Short](ByVal value As Short)
    Bytes(BitConverter.GetBytes(value))
  End Sub

  Public Sub Int(ByVal value As Integer)
    Bytes(BitConverter.GetBytes(value))
  End Sub

  Public Function BVarChar(ByVal text As String) As Byte()
    Return New Byte() {CByte(text.Length)}.Concat(Encoding.Unicode.GetBytes(text)).ToArray()
  End Function

  Public Function BVarByte(ByVal b() As Byte) As Byte()
    Return New Byte() {CByte(b.Length)}.Concat(b).ToArray()
  End Function

  Public Sub EnvChange(ByVal type As Byte, ByVal newValue() As Byte, ByVal oldValue() As Byte)
    Bytes(&HE3)
    [Short](CShort(1 + newValue.Length + oldValue.Length))
    Bytes(type)
    Bytes(newValue)
    Bytes(oldValue)
  End Sub

  ''' <summary>
  ''' DONE (FD), DONEPROC (FE) or DONEINPROC (FF).
  ''' </summary>
  Public Sub Done(ByVal token As Byte, ByVal status As Short, ByVal command As Short, ByVal rows As Long)
    Bytes(token)
    [Short](status)
    [Short](command)
    Bytes(BitConverter.GetBytes(rows))
  End Sub

  ''' <summary>
  ''' An ERROR token of class 16, which SqlClient raises as a SqlException.
  ''' </summary>
  Public Sub ErrorMessage(ByVal message As String)
    Dim text() As Byte = Encoding.Unicode.GetBytes(message)
    Dim server() As Byte = BVarChar("stand-in")
    Bytes(&HAA)
    [Short](CShort(4 + 1 + 1 + 2 + text.Length + server.Length + 1 + 4))
    Int(50000)
    Bytes(1, 16)
    [Short](CShort(message.Length))
    Bytes(text)
    Bytes(server)
    Bytes(0)
    Int(1)
  End Sub

  Public Function ToArray() As Byte()
    Return data.ToArray()
  End Function
End Class
