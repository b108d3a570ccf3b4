Option Explicit On
Option Strict On
Imports System.Reflection
Imports System.Net

''' <summary>
''' Helper class for App Declaration code
''' </summary>
''' <remarks></remarks>
Public Module App

    ''' <summary>
    ''' Enumerator
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum AssemblyMode
        CallingAssembly
        EntryAssembly
        ExecutingAssembly
    End Enum

    ''' <summary>
    ''' Determines the location of the calling assembly
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FullExeName() As String
        ' GetCallingAssembly here gives the assembly that called FullExeName, which is not
        ' necessarily this library or the startup program.
        Return [Assembly].GetCallingAssembly.Location
    End Function

    ''' <summary>
    ''' Determines the application directory path
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Path() As String
        Path = My.Application.Info.DirectoryPath
    End Function

    ''' <summary>
    ''' Determines the application assembly name
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ExeName() As String
        ExeName = My.Application.Info.AssemblyName
    End Function

    ''' <summary>
    ''' Determines the major version number
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Major() As Integer
        Major = My.Application.Info.Version.Major
    End Function

    ''' <summary>
    ''' Determines the minor version number
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Minor() As Integer
        Minor = My.Application.Info.Version.Minor
    End Function

    ''' <summary>
    ''' Determines the build number
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Build() As Integer
        Build = My.Application.Info.Version.Build
    End Function

    ''' <summary>
    ''' Determines the revision number
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Revision() As Integer
        Revision = My.Application.Info.Version.Revision
    End Function

    ''' <summary>
    ''' Determines the Container assembly that host this assembly
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ContainerModuleLocation() As String
        ' GetEntryAssembly is the process's startup assembly. It is Nothing when there is no
        ' managed entry point.
        Return [Assembly].GetEntryAssembly.Location
    End Function

    ''' <summary>
    ''' Determines the Container assembly name that host this assembly
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ContainerModuleName() As String
        Dim s As String
        s = [Assembly].GetEntryAssembly.Location
        ' Removes the folder and then the extension, so "...\Tool.exe" gives "Tool".
        s = Mid$(s, InStrRev(s, IO.Path.DirectorySeparatorChar) + 1)
        s = Mid$(s, 1, InStrRev(s, ".") - 1)
        Return s
    End Function

    ''' <summary>
    ''' Determines the Container assembly path that host this assembly
    ''' </summary>
    ''' <returns>Container path</returns>
    ''' <remarks></remarks>
    Public Function ContainerModulePath() As String
        Dim s As String
        s = [Assembly].GetEntryAssembly.Location
        ' The result keeps its trailing folder separator.
        s = Mid$(s, 1, InStrRev(s, IO.Path.DirectorySeparatorChar))
        Return s
    End Function

    ''' <summary>
    ''' Host current local Ip Address of host
    ''' </summary>
    ''' <returns>String</returns>
    ''' <remarks>Reference: http://www.daniweb.com/software-development/vbnet/threads/266147</remarks>
    Public Function GetIPAddress() As String
        Dim Host As String = Dns.GetHostName()
        Dim IPAddress As IPAddress()
        Dim IPEntry As IPHostEntry = Dns.GetHostEntry(Host)
        IPAddress = IPEntry.AddressList
        ' AddressList can hold IPv4 and IPv6 addresses, so the first entry may be an IPv6 address.
        Return IPAddress(0).ToString()
    End Function

    ''' <summary>
    ''' Retrieve current chosen assembly
    ''' </summary>
    ''' <param name="asm">AssemblyMode</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public Function GetDescription(ByVal asm As AssemblyMode) As String
        Dim source As String
        Select Case asm
            Case AssemblyMode.CallingAssembly
                ' This gives the assembly that called GetDescription.
                source = [Assembly].GetCallingAssembly.GetName.FullName
            Case AssemblyMode.EntryAssembly
                source = [Assembly].GetEntryAssembly.GetName.FullName
            Case AssemblyMode.ExecutingAssembly
                source = [Assembly].GetExecutingAssembly.GetName.FullName
            Case Else
                source = [Assembly].GetExecutingAssembly.GetName.FullName
        End Select
        ' FullName has the form "Name, Version=..., Culture=..., PublicKeyToken=...", so tokens 0
        ' and 1 give the name and "Version=...".
        Dim tok() As String = source.Split(CChar(","))
        Return tok(0).Trim & " - " & tok(1).Trim
    End Function

End Module
