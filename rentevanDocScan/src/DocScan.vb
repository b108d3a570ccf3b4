' Starts the program by creating the daily file log, then the registry-based configuration, then
' showing the scan form modally. The folder properties read and write through the shared
' configuration object, so they only work after Main has created it. When no folder is stored,
' each property falls back to the application's own directory.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb

Module DocScan

  Public scanForm As frmScan
  Public Property SysCfg() As cConfig
  Public Property SysLog() As cLog

  Public Property InputFolder() As String
    Get
      Return SysCfg.Value("General", "InputFolder", My.Application.Info.DirectoryPath)
    End Get
    Set(ByVal Value As String)
      SysCfg.Value("General", "InputFolder") = Value
    End Set
  End Property

  Public Property OutputFolder() As String
    Get
      Return SysCfg.Value("General", "OutputFolder", My.Application.Info.DirectoryPath)
    End Get
    Set(ByVal Value As String)
      SysCfg.Value("General", "OutputFolder") = Value
    End Set
  End Property

  <STAThread()> _
  Public Sub Main()

    Try
      'Crear el objeto global de logging
      SysLog = New cLog
      SysLog.DailyLog = True
      SysLog.Application = "DocScan"
      SysLog.LogTarget = cLog.LogTargets.FILE
      SysLog.Log(String.Format("{0} {1} starting.", My.Application.Info.AssemblyName, My.Application.Info.Version.ToString), cLog.EventTypes.Info, True)

      'Crear el objeto de configuracion
      SysCfg = New cConfig
      SysCfg.ValueNotSet = ""
      SysCfg.Location = cConfig.Locations.REGISTRY
      SysCfg.SetProgram()

      'Cargar el formulario principal
      scanForm = New frmScan
      ' ShowDialog blocks until the form closes, so Dispose and the return run only after the user
      ' is done.
      scanForm.ShowDialog()
      scanForm.Dispose()

      Return
    Catch ex As Exception
      SysLog.ErrorMessage(ex)
    End Try

  End Sub

End Module
