' Stand-in for the ArcMap program's start: "ArcMap.exe <Config.esaddinx> <add-in dll>" loads the add-in and shows
' the main window; "ArcMap.exe --set-install-dir <path>" writes the install folder the add-in reads from the registry.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Desktop.AddIns

Public Module Program
    Public Function Main(args As String()) As Integer
        If args.Length = 2 AndAlso args(0) = "--set-install-dir" Then
            Using key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\ESRI\RiverCensus")
                key.SetValue("InstallDir", args(1))
            End Using
            Return 0
        End If
        If args.Length <> 2 Then
            Console.Error.WriteLine("usage: ArcMap.exe <Config.esaddinx> <add-in dll> | --set-install-dir <path>")
            Return 2
        End If
        Application.EnableVisualStyles()
        Dim host = AddInHost.Load(args(0), args(1))
        Application.Run(New MainForm(host))
        Return 0
    End Function
End Module
