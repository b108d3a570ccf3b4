' When the table is initialized it is emptied and refilled with label/value rows describing the
' running executable, host, operating system, runtime, processor and memory.
Imports Microsoft.VisualBasic.Devices
Partial Class AboutGrid
    Partial Class dtAboutGridDataTable
        Private Sub dtAboutGridDataTable_Initialized(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Initialized

            ' Clearing first keeps rows from piling up if Initialized fires again.
            Me.Clear()

            ' The path assumes the executable's file name matches the assembly name.
            Me.Rows.Add("Application", My.Application.Info.DirectoryPath + "\" + My.Application.Info.AssemblyName + ".exe")

            Me.Rows.Add("Host Name", My.Computer.Name)
            Me.Rows.Add("OS Name", My.Computer.Info.OSFullName)
            Me.Rows.Add("OS Platform", My.Computer.Info.OSPlatform)
            Me.Rows.Add("OS Version", My.Computer.Info.OSVersion)
            Me.Rows.Add("Framework", Environment.Version.ToString())

            Me.Rows.Add("Processor", Environment.GetEnvironmentVariable("PROCESSOR_IDENTIFIER"))

            ' Integer division drops the remainder, so 8,589,934,592 bytes becomes "8,388,608 KB"
            ' and the ".##" decimals never appear.
            Me.Rows.Add("Memory", String.Format("{0:###,###.##} KB", CLng(My.Computer.Info.TotalPhysicalMemory) \ 1024))
            Me.Rows.Add("Available Memory", String.Format("{0:###,###.##} KB", CLng(My.Computer.Info.AvailablePhysicalMemory) \ 1024))
        End Sub

        Private Sub dtAboutGridDataTable_dtAboutGridRowChanging(ByVal sender As System.Object, ByVal e As rentevan.DocScan.AboutGrid.dtAboutGridRowChangeEvent) Handles Me.dtAboutGridRowChanging

        End Sub

    End Class

End Class
