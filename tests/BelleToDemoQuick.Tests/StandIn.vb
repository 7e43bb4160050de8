Imports System.Diagnostics
Imports System.IO

''' <summary>
''' The reader stand-in (stubs/reader.py), started on its own host in the namespaces of
''' stubs/netns.sh, which the tests run under.
''' </summary>
Public Class StandIn
    Implements IDisposable

    Public Shared ReadOnly Host As String = Environment.GetEnvironmentVariable("READER_IP")
    Public Const Port As Integer = 49152
    Private ReadOnly proc As Process

    Public Sub New(args As String)
        Dim ns As String = Environment.GetEnvironmentVariable("READER_NS")
        If ns Is Nothing Then Throw New InvalidOperationException("run the tests through stubs/netns.sh")
        Dim script As String = Path.Combine(Root(), "stubs", "reader.py")
        proc = Process.Start(New ProcessStartInfo("ip", String.Format("netns exec {0} python3 {1} --host {2} {3}", ns, script, Host, args)) With {
            .UseShellExecute = False, .RedirectStandardOutput = True})
        ' The stand-in prints a line once it listens.
        proc.StandardOutput.ReadLine()
    End Sub

    Private Shared Function Root() As String
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(dir, "stubs", "reader.py"))
            dir = Path.GetDirectoryName(dir.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Return dir
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        proc.Kill()
        proc.WaitForExit()
    End Sub
End Class

''' <summary>The program's main form, connected over TCP to a stand-in started with args.</summary>
Public Class Session
    Implements IDisposable

    Public ReadOnly Reader As StandIn
    Public ReadOnly Main As FormMain

    Public Sub New(args As String)
        Reader = New StandIn(args)
        Try
            Main = ShowMain()
            ConnectNet(StandIn.Host, StandIn.Port)
            ' The work parameters, read last on connect, enable the mode button.
            WaitFor(Function() Find(Of Button)(Main, "BtnChangeWorkMode").Enabled)
        Catch
            ' Using never gets a session that failed to start, so its stand-in stops here.
            Reader.Dispose()
            Throw
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Close(Main)
        Reader.Dispose()
    End Sub
End Class
