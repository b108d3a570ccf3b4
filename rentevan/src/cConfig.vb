' Reads, writes and deletes string settings addressed by section and key, in a backend chosen by
' Location: an INI file through the kernel32 profile API, an XML file, the current user's registry
' settings, a late-bound database object, or a SqlClient connection or caller-supplied delegates.
' Each access to the indexed Value property re-reads or re-writes the backend, and a missing entry
' reads as Nothing. Program names the INI or XML file and gives the registry application name;
' Table names the database table. Set Location before calling SetProgram, because SetProgram picks
' the file extension from it. Option Compare Text makes every string "=" in this file
' case-insensitive.
Option Compare Text
Imports System.Runtime.InteropServices

Public Class cConfig

    ''' <summary>
    ''' Default has no branch in Value or DelKey, so with it reads return Nothing and writes and
    ''' deletes do nothing.
    ''' </summary>
    Public Enum Locations
        [Default]
        File
        DataBase
        xml
        SQLClient
        Registry
    End Enum

#Region "Properties"
    Public Property Table As String
        Get
            Return mTable
        End Get
        Set(ByVal value As String)
            mTable = value
        End Set
    End Property
    Public Property dbConnection As Object
        Get
            Return dbcfg
        End Get
        Set(ByVal value As Object)
            dbcfg = value
        End Set
    End Property
    ''' <summary>
    ''' Every database or SQLClient write overwrites this with VarType of the written string, and
    ''' inserts store it in cfg_type.
    ''' </summary>
    Public Property DataType As Integer
        Get
            Return mDataType
        End Get
        Set(ByVal value As Integer)
            mDataType = value
        End Set
    End Property
    Public Property Location As Locations
        Get
            Return mLocation
        End Get
        Set(ByVal value As Locations)
            mLocation = value
        End Set
    End Property
    Public Property ValueNotSet As String
        Get
            Return mValueNotSet
        End Get
        Set(ByVal value As String)
            mValueNotSet = value
        End Set
    End Property
    Public Property DBLayer As Object
        Get
            Return mDBLayer
        End Get
        Set(ByVal value As Object)
            mDBLayer = value
        End Set
    End Property
    ''' <summary>
    ''' With the SQLClient location, a set delegate replaces the SqlCommand on dbConnection for
    ''' reads, for the count and max queries of a write, and for DelKey's delete.
    ''' </summary>
    Public Delegate Function DBReadDlg(ByVal SqlCommand As String) As DataSet
    Public Property DBReadFnc As DBReadDlg
        Get
            Return mDBReadFnc
        End Get
        Set(ByVal value As DBReadDlg)
            mDBReadFnc = value
        End Set
    End Property
    ''' <summary>
    ''' Used only when DBReadFnc is also set; a write with just one of the two delegates runs
    ''' entirely on dbConnection.
    ''' </summary>
    Public Delegate Function DBWriteDlg(ByVal SqlCommand As String) As Long
    Public Property DBWriteFnc As DBWriteDlg
        Get
            Return mDBWriteFnc
        End Get
        Set(ByVal value As DBWriteDlg)
            mDBWriteFnc = value
        End Set
    End Property
    Default Public Property Value(ByVal Section As String, ByVal Key As String) As String
        Get
            Dim str As String
            Select Case mLocation
                Case Locations.File
                    str = LoadIni(Section, Key, Program)
                    If str IsNot Nothing Then Return str.Trim() Else Return Nothing
                Case Locations.DataBase
                    ' Quotes in section and key are doubled, while Table is inserted as it stands;
                    ' dbConnection must be an object with an OpenSnapshot method whose result
                    ' exposes EOF and Item.
                    mSQLCommand = String.Format("SELECT cfg_value1,cfg_type FROM {0} WHERE cfg_section='{1}' AND cfg_key='{2}'", Table, Replace(Section, "'", "''"), Replace(Key, "'", "''"))
                    dbResult = dbcfg.OpenSnapshot(mSQLCommand)
                    If Not dbResult.EOF Then
                        ' cfg_type holds a VariantType code; a Boolean row returns "True" only
                        ' when cfg_value1 equals 1, and any other value returns "False".
                        Select Case dbResult.Item("cfg_type")
                            Case VariantType.Boolean
                                If dbResult.Item("cfg_value1") = 1 Then Return CStr(True) Else Return CStr(False)
                            Case VariantType.String
                                ' Appending "" turns a DBNull into an empty string before
                                ' trimming.
                                Return Trim(dbResult.Item("cfg_value1") & "")
                            Case Else
                                Return Trim(dbResult.Item("cfg_value1"))
                        End Select
                    End If
                Case Locations.SQLClient
                    Dim sqlDR As SqlClient.SqlDataReader = Nothing
                    Try
                        mSQLCommand = String.Format("SELECT cfg_value1,cfg_type FROM {0} WHERE cfg_section='{1}' AND cfg_key='{2}'", Table, Replace(Section, "'", "''"), Replace(Key, "'", "''"))
                        If DBReadFnc Is Nothing Then
                            ' Here dbConnection must be an open SqlConnection; SingleRow means
                            ' only the first matching row is read.
                            Dim sqlCM As New SqlClient.SqlCommand(mSQLCommand, dbcfg)
                            sqlDR = sqlCM.ExecuteReader(CommandBehavior.SingleResult Or CommandBehavior.SingleRow)
                            If sqlDR.HasRows Then
                                sqlDR.Read()
                                Select Case sqlDR("cfg_type")
                                    Case VariantType.Boolean
                                        If sqlDR("cfg_value1") = 1 Then Return CStr(True) Else Return CStr(False)
                                    Case VariantType.String
                                        Return sqlDR("cfg_value1").ToString.Trim()
                                    Case Else
                                        Return sqlDR("cfg_value1")
                                End Select
                            End If
                        Else
                            Dim ds As DataSet = DBReadFnc.Invoke(mSQLCommand)
                            ' This path ignores cfg_type and returns the trimmed text, so a
                            ' Boolean stored as 1 reads as "1" rather than "True"; no rows falls
                            ' through to Nothing.
                            If ds.Tables(0).Rows.Count > 0 Then Return ds.Tables(0).Rows(0).Item("cfg_value1").ToString.Trim()
                        End If
                    Catch ex As Exception
                        ' The wrapper keeps the original message and carries the original
                        ' exception as InnerException.
                        Throw New Exception(ex.Message, ex)
                    Finally
                        ' Errors while closing the reader are dropped so they cannot replace the
                        ' value being returned or the exception being thrown.
                        Try
                            If Not sqlDR Is Nothing Then sqlDR.Close()
                        Catch
                        End Try
                    End Try
                Case Locations.xml
                    Dim xmlDoc As New Xml.XmlDocument
                    Dim xmlSection As Xml.XmlNode
                    Dim xmlKey As Xml.XmlNode
                    ' A missing file is treated as an empty Config root; nothing is saved on a
                    ' read.
                    If (New IO.FileInfo(Program)).Exists Then
                        xmlDoc.Load(Program)
                    Else
                        xmlDoc.AppendChild(xmlDoc.CreateElement("Config"))
                    End If
                    ' GetXmlNodeCI returns Nothing for a Nothing parent, so a missing section
                    ' flows through to a missing key and a Nothing result.
                    xmlSection = GetXmlNodeCI(xmlDoc.DocumentElement, Section)
                    xmlKey = GetXmlNodeCI(xmlSection, Key)
                    If xmlKey IsNot Nothing Then Return xmlKey.InnerText
                    Return Nothing
                Case Locations.Registry
                    ' The current user's settings of the program, named by Program's file name.
                    ' The default vbNullChar marks a missing key, which reads as Nothing.
                    str = GetSetting(IO.Path.GetFileName(Program), Section, Key, vbNullChar)
                    If Not str.Equals(vbNullChar) Then Return str
            End Select
            Return Nothing
        End Get
        Set(ByVal value As String)
            Select Case mLocation
                Case Locations.File
                    WriteIni(Section, Key, value, Program)
                Case Locations.DataBase
                    mDataType = VarType(value)
                    ' Str2DB quotes the strings; a row that already exists is updated, otherwise a
                    ' new row is inserted.
                    mSQLCommand = "SELECT cfg_value1,cfg_type FROM " & Table & " WHERE cfg_section=" & Str2DB(Section) & " AND cfg_key=" & Str2DB(Key)
                    dbResult = dbcfg.OpenSnapshot(mSQLCommand)
                    If dbResult.EOF Then
                        If mLocation = Locations.Default Then
                            WriteIni(Section, Key, value, Program)
                        Else
                            Dim nextId As Integer
                            mSQLCommand = "SELECT max(cfg_rid) FROM " & Table & " "
                            dbResult = dbcfg.OpenSnapshot(mSQLCommand)
                            ' The new id is the table's largest cfg_rid plus one, e.g. 41 gives
                            ' 42; max over an empty table is NULL, which yields 1.
                            If Not IsDBNull(dbResult.Item(0)) Then nextId = dbResult.Item(0) + 1 Else nextId = 1
                            mSQLCommand = "INSERT INTO " & Table & " (cfg_rid,cfg_section,cfg_key,cfg_value1,cfg_type) VALUES (" & nextId & "," & Str2DB(Section) & "," & Str2DB(Key) & "," & Str2DB(value) & "," & mDataType & ")"
                            dbcfg.Execute(mSQLCommand)
                        End If
                    Else
                        ' Only cfg_value1 changes on update; the row's stored cfg_type stays as it
                        ' was.
                        mSQLCommand = "UPDATE " & Table & " SET cfg_value1= " & Str2DB(value) & " WHERE cfg_section= " & Str2DB(Section) & " AND cfg_key=" & Str2DB(Key)
                        dbcfg.Execute(mSQLCommand)
                    End If
                Case Locations.SQLClient
                    If (DBReadFnc Is Nothing Or DBWriteFnc Is Nothing) Then
                        Dim sqlCM As New SqlClient.SqlCommand()
                        Dim nextId As Integer
                        sqlCM.Connection = dbcfg
                        mDataType = VarType(value)
                        ' A count of zero selects the insert branch; any other count updates every
                        ' matching row.
                        sqlCM.CommandText = String.Format("select count(*) from {0} where cfg_section={1} and cfg_key={2}", Table, Str2DB(Section), Str2DB(Key))
                        If sqlCM.ExecuteScalar = 0 Then
                            ' isnull makes the query return 1 on an empty table, e.g. a largest id
                            ' of 7 returns 8.
                            sqlCM.CommandText = String.Format("SELECT isnull(MAX(cfg_rid)+1,1) FROM {0}", Table)
                            If IsDBNull(sqlCM.ExecuteScalar) Then
                                nextId = 1
                            Else
                                nextId = CInt(sqlCM.ExecuteScalar())
                            End If
                            sqlCM.CommandText = String.Format("INSERT INTO {0}(cfg_rid,cfg_section,cfg_key,cfg_value1,cfg_type) VALUES ({1},{2},{3},{4},{5})", Table, nextId, Str2DB(Section), Str2DB(Key), Str2DB(value), mDataType)
                            sqlCM.ExecuteNonQuery()
                        Else
                            ' The placeholders are bound by position: {1} is the section, {2} the
                            ' key and {3} the new value.
                            sqlCM.CommandText = String.Format("UPDATE {0} SET cfg_value1={3} WHERE cfg_section={1} AND cfg_key={2}", Table, Str2DB(Section), Str2DB(Key), Str2DB(value))
                            sqlCM.ExecuteNonQuery()
                        End If
                    Else
                        Dim ds As DataSet
                        Dim nextId As Integer
                        mDataType = VarType(value)
                        mSQLCommand = String.Format("select count(*) from {0} where cfg_section={1} and cfg_key={2}", Table, Str2DB(Section), Str2DB(Key))
                        ds = DBReadFnc.Invoke(mSQLCommand)
                        ' The count comes back as the first cell of the first table of the
                        ' returned DataSet.
                        If ds.Tables(0).Rows(0).Item(0) = 0 Then
                            mSQLCommand = String.Format("SELECT isnull(MAX(cfg_rid)+1,1) FROM {0}", Table)
                            ds = DBReadFnc.Invoke(mSQLCommand)
                            nextId = CInt(ds.Tables(0).Rows(0).Item(0))
                            mSQLCommand = String.Format("INSERT INTO {0}(cfg_rid,cfg_section,cfg_key,cfg_value1,cfg_type) VALUES ({1},{2},{3},{4},{5})", Table, nextId, Str2DB(Section), Str2DB(Key), Str2DB(value), mDataType)
                        Else
                            mSQLCommand = String.Format("UPDATE {0} SET cfg_value1={3} WHERE cfg_section={1} AND cfg_key={2}", Table, Str2DB(Section), Str2DB(Key), Str2DB(value))
                        End If
                        ' Exactly one statement, the insert or the update built above, goes to the
                        ' write delegate.
                        DBWriteFnc.Invoke(mSQLCommand)
                    End If
                Case Locations.xml
                    Dim xmlDoc As New Xml.XmlDocument
                    Dim xmlNode As Xml.XmlNode
                    Dim xmlSection As Xml.XmlNode
                    If (New IO.FileInfo(Program)).Exists Then
                        xmlDoc.Load(Program)
                    Else
                        xmlDoc.AppendChild(xmlDoc.CreateElement("Config"))
                    End If
                    ' Missing section and key elements are created under the root, then the whole
                    ' document is saved, creating the file if needed; lookups ignore case, so an
                    ' existing element keeps its stored spelling.
                    xmlSection = GetXmlNodeCI(xmlDoc.DocumentElement, Section)
                    If xmlSection Is Nothing Then
                        ' CreateElement takes the section and key text as element names, so they
                        ' must be valid XML names.
                        xmlSection = xmlDoc.CreateElement(Section)
                        xmlDoc.DocumentElement.AppendChild(xmlSection)
                    End If
                    xmlNode = GetXmlNodeCI(xmlSection, Key)
                    If xmlNode Is Nothing Then
                        xmlNode = xmlDoc.CreateElement(Key)
                        xmlSection.AppendChild(xmlNode)
                    End If
                    xmlNode.InnerText = value
                    xmlDoc.Save(Program)
                Case Locations.Registry
                    ' Writes to the current user's settings under Program's file name, the same
                    ' place the read looks.
                    SaveSetting(IO.Path.GetFileName(Program), Section, Key, value)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Uses the Section property as the section, so it must be set first.
    ''' </summary>
    Default Public Property Value(ByVal Key As String) As String
        Get
            Return Value(Section, Key)
        End Get
        Set(ByVal value As String)
            Me.Value(Section, Key) = value
        End Set
    End Property

    ''' <summary>
    ''' The default applies only when the read returns Nothing; an empty stored value is returned as
    ''' is. With WriteDefault the default is also stored through the two-argument setter.
    ''' </summary>
    Default Public ReadOnly Property Value(ByVal Section As String, ByVal Key As String, ByVal DefaultValue As String, Optional ByVal WriteDefault As Boolean = False) As String
        Get
            Dim str As String = Value(Section, Key)
            If str Is Nothing Then
                If WriteDefault Then Value(Section, Key) = DefaultValue
                Return DefaultValue
            End If
            Return str
        End Get
    End Property

    Public Property Section As String
        Get
            Return _section
        End Get
        Set(ByVal value As String)
            _section = value
        End Set
    End Property
    ''' <summary>
    ''' When no name has been set, the getter derives one from the location of its calling assembly,
    ''' swapping the extension for .ini, e.g. C:\app\tool.exe gives C:\app\tool.ini; the result is
    ''' cached in _program.
    ''' </summary>
    Public Property Program As String
        Get
            If _program = String.Empty Then
                Dim str As String = Reflection.Assembly.GetCallingAssembly.Location
                _program = str.Substring(0, str.LastIndexOf(".")) & ".ini"
            End If
            Return _program
        End Get
        Set(ByVal value As String)
            _program = value
        End Set
    End Property

    Private _section As String
    Private _program As String = String.Empty

#End Region

#Region "WindowsAPI"

    ''' <summary>
    ''' The ANSI entry points are used, so characters outside the system code page do not survive a
    ''' round trip through the INI file.
    ''' </summary>
    ' lpString goes as a plain pointer, so a Nothing value reaches the API as NULL and deletes the key.
    Private Declare Function WritePrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpString As String, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' Returns the number of characters copied into lpReturnedString, not counting the terminating
    ''' null.
    ''' </summary>
    Private Declare Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

#End Region

    ''' <summary>
    ''' dbcfg holds the connection for the DataBase and SQLClient locations; dbResult holds the last
    ''' snapshot, and both are late-bound.
    ''' </summary>
    Private dbcfg, dbResult
    ''' <summary>
    ''' Holds the last SQL statement built by any method, shared across calls.
    ''' </summary>
    Private mSQLCommand As String
    Private mTable As String
    Private mDataType As Integer
    Private mLocation As Locations
    Private mValueNotSet As String
    Private mDBLayer
    Private mDBReadFnc As DBReadDlg
    Private mDBWriteFnc As DBWriteDlg

    ''' <summary>
    ''' Passes the Section property, and a Nothing DefaultValue reaches Value as Nothing, so this
    ''' overload returns Nothing for a missing key.
    ''' </summary>
    <Obsolete("Replaced with Value")> _
    Public Function GetValue(ByVal Key As String, Optional ByVal WriteDefault As Boolean = False, Optional ByVal DefaultValue As Object = Nothing) As String
        Return Value(Section, Key, DefaultValue, WriteDefault)
    End Function
    <Obsolete("Replaced with Value")> _
    Public Function GetValue(ByVal Section As String, ByVal Key As String, Optional ByVal DefaultValue As Object = Nothing, Optional ByVal WriteDefault As Boolean = False) As String
        Dim str As String = Value(Section, Key)
        If str Is Nothing Then
            ' Unlike the one-key overload, a Nothing default becomes "", so this overload never
            ' returns Nothing.
            If DefaultValue Is Nothing Then str = "" Else str = DefaultValue
            If WriteDefault Then Value(Section, Key) = str
            Return str
        End If
        Return str
    End Function

    Public Sub DelKey(ByVal Section As String, ByVal Key As String)
        Dim sqlCom As SqlClient.SqlCommand
        Select Case Location
            Case Locations.File
                WritePrivateProfileString(Section, Key, Nothing, Program)
            Case Locations.DataBase
                mSQLCommand = String.Format("DELETE FROM {0} WHERE cfg_section={1} AND cfg_key={2}", Table, Str2DB(Section), Str2DB(Key))
                dbcfg.Execute(mSQLCommand)
            Case Locations.SQLClient
                mSQLCommand = String.Format("DELETE FROM {0} WHERE cfg_section={1} AND cfg_key={2}", Table, Str2DB(Section), Str2DB(Key))
                If DBReadFnc Is Nothing Then
                    sqlCom = New SqlClient.SqlCommand(mSQLCommand, dbcfg)
                    sqlCom.ExecuteNonQuery()
                Else
                    ' The delete runs through the read delegate, and only DBReadFnc decides which
                    ' path is taken.
                    DBReadFnc.Invoke(mSQLCommand)
                End If
            Case Locations.xml
                Dim xmlDoc As New Xml.XmlDocument
                Dim xmlKey As Xml.XmlNode
                If (New IO.FileInfo(Program)).Exists Then
                    xmlDoc.Load(Program)
                    xmlKey = GetXmlNodeCI(GetXmlNodeCI(xmlDoc.DocumentElement, Section), Key)
                    ' The file is saved only when a key was actually removed; a missing file
                    ' leaves everything unchanged.
                    If xmlKey IsNot Nothing Then xmlKey.ParentNode.RemoveChild(xmlKey) : xmlDoc.Save(Program)
                End If
            Case Locations.Registry
                DeleteSetting(IO.Path.GetFileName(Program), Section, Key)
        End Select
    End Sub

    ''' <summary>
    ''' The defaults give an XML store and the table syscfg; Program is resolved lazily by its
    ''' getter.
    ''' </summary>
    Public Sub New()
        Me.Table = "syscfg"
        Me.mDataType = VariantType.Variant
        Me.mValueNotSet = ""
        Me.mLocation = Locations.xml
    End Sub

    Public Sub SetProgram()
        SetProgram(Reflection.Assembly.GetCallingAssembly.Location)
    End Sub
    ''' <summary>
    ''' Replaces the last extension with .Config plus a location-specific suffix, e.g.
    ''' C:\app\tool.exe gives C:\app\tool.Config.xml for xml and C:\app\tool.Config.ini for every
    ''' other location, including Registry, whose application name then becomes tool.Config.ini.
    ''' </summary>
    Public Sub SetProgram(ByVal exeName As String)
        Dim sFilename As String
        Dim pos As Integer

        sFilename = exeName
        pos = sFilename.LastIndexOf(".")
        If pos > -1 Then
            sFilename = sFilename.Substring(0, pos) & ".Config"
        Else
            sFilename = sFilename & ".Config"
        End If

        Select Case Location
            Case Locations.xml
                sFilename = sFilename & ".xml"
            Case Locations.File
                sFilename = sFilename & ".ini"
            Case Locations.DataBase
                sFilename = sFilename & ".ini"
            Case Else
                sFilename = sFilename & ".ini"
        End Select

        Program = sFilename
    End Sub

    ''' <summary>
    ''' Two reads with different defaults tell a missing key from an empty one. The first uses "" as
    ''' the default; an empty result triggers a second read with "*", which returns "*" only when
    ''' the key is absent, giving Nothing. A stored empty value therefore returns "".
    ''' </summary>
    Private Function LoadIni(ByVal section As String, ByVal keyName As String, ByVal file As String) As String
        Dim defaultString As String = ""
        Dim buffer As String
        Dim size As Integer
        Dim temp As String
        ' The 512-character buffer limits a value to 511 characters; longer values come back
        ' truncated.
        buffer = Space(512)

        size = GetPrivateProfileString(section, keyName, defaultString, buffer, buffer.Length, file)
        temp = buffer.Substring(0, size)

        If temp = defaultString Then
            defaultString = "*"
            buffer = Space(512)
            size = GetPrivateProfileString(section, keyName, defaultString, buffer, buffer.Length, file)
            temp = buffer.Substring(0, size)
            If temp = defaultString Then Return Nothing
        End If
        Return temp
    End Function

    Private Sub WriteIni(ByVal section As String, ByVal keyName As String, ByVal value As String, ByVal file As String)
        WritePrivateProfileString(section, keyName, value, file)
    End Sub

    ''' <summary>
    ''' Concatenating "" turns Nothing into an empty string; null characters become spaces; a blank
    ''' result becomes unquoted NULL, and anything else is trimmed, with quotes doubled, e.g. " it's
    ''' " gives 'it''s'.
    ''' </summary>
    Private Function Str2DB(ByVal value As String) As String
        value = value & ""
        value = value.Replace(vbNullChar, " ")
        If value.Trim() = "" Then
            Return "NULL"
        Else
            Return "'" & value.Trim.Replace("'", "''") & "'"
        End If
    End Function

    ''' <summary>
    ''' Only direct children are searched, names are compared upper-cased, and the first match wins;
    ''' a Nothing parent gives Nothing.
    ''' </summary>
    Private Function GetXmlNodeCI(ByVal node As Xml.XmlNode, ByVal childName As String) As Xml.XmlNode
        If (Not node Is Nothing) Then
            Dim x As Xml.XmlNode
            For Each x In node.ChildNodes
                If x.Name.ToUpper = childName.ToUpper Then Return x
            Next
        End If
        Return Nothing
    End Function

End Class
