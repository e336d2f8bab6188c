''' <summary>
''' Starts the SQL Server stand-in of stubs/ on a free port with a fresh data folder, holding harasy,
''' harasy1, harasy2 and sal with the tables of src/harasy.sql, and points the program's settings at it.
''' </summary>
Public Class StandIn
    Implements IDisposable
    Public ReadOnly Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
    ReadOnly server As Process

    Public Sub New()
        Dim root = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../.."))
        Dim schema = IO.Path.Combine(root, "src/harasy.sql")
        Dim info As New ProcessStartInfo("dotnet", String.Join(" ", IO.Path.Combine(root, "stubs/bin/Debug/net10.0/SqlServerStandIn.dll"), Folder, "1234", "0",
            "harasy=" & schema, "harasy1=" & schema, "harasy2=" & schema, "sal=" & schema)) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        server = Process.Start(info)
        servername = "127.0.0.1," & server.StandardOutput.ReadLine().Split(","c)(1)
        sapass = "1234"
    End Sub

    ''' <summary>Runs action, closing every message box it shows; gives how many it showed.</summary>
    Public Shared Function Boxes(action As Action) As Integer
        Dim count = 0
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.GetType().Name.Contains("MessageBox")).ToList()
                                       f.Close()
                                       count += 1
                                   Next
                               End Sub
        timer.Start()
        action()
        timer.Dispose()
        Return count
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        server.Kill()
        IO.Directory.Delete(Folder, True)
    End Sub
End Class
