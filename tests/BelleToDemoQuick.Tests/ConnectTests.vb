''' <summary>
''' Tests the network connect path end to end by driving the real dialog. ConnectNet picks the NET
''' interface, types host and port and clicks OK. The test thread then polls the main form's title,
''' log and buttons through WaitFor and Run, which read them on the UI thread. The first test
''' connects to a StandIn, checks the logged frames and disconnects through BtnComm. The second aims
''' one port higher, where nothing listens, and expects an error and no connection.
''' </summary>
Public Class ConnectTests
    <Fact>
    Public Sub ConnectShowsTheReaderAndDisconnects()
        Using reader As New StandIn("--address 7 --mode I --version 2.1.0")
            Dim main As FormMain = ShowMain()
            ConnectNet(StandIn.Host, StandIn.Port)
            ' The version reaches the title only after the reader has answered, so it is awaited
            ' before the exact title is compared.
            Assert.True(WaitFor(Function() main.Text.Contains("Version")), main.Text)
            Assert.Equal("Quick Demo - [Type:I81 - Version:2.1.0 - Address: 7]", Run(Function() main.Text))
            Dim log As String = Ui.Log(main)
            Assert.Contains("CONNECTED OK> " & StandIn.Host & ":" & StandIn.Port, log)
            Assert.Contains("Tx> 7CFFFF823200D2", log)
            Assert.Contains("Rx> 7C070082", log)
            Assert.Contains("Tx> 7C0700813200CA", log)
            Assert.Contains("Rx> 7C070081", log)
            Assert.True(WaitFor(Function() Find(Of Button)(main, "BtnComm").Text = "DisConnect Device"))
            Assert.True(Run(Function() Find(Of Button)(main, "BtnGetBaseParam").Enabled AndAlso Find(Of Button)(main, "BtnGetTxPwer").Enabled))

            Click(main, "BtnComm")
            Assert.True(WaitFor(Function() Find(Of Button)(main, "BtnComm").Text = "Connect Device"))
            Assert.Contains("DISCONNECT OK> ", Ui.Log(main))
            Close(main)
        End Using
    End Sub

    <Fact>
    Public Sub ConnectToAPortWithNoReaderFails()
        Dim main As FormMain = ShowMain()
        ' No StandIn runs in this test, so nothing listens on Port + 1.
        ConnectNet(StandIn.Host, StandIn.Port + 1)
        Assert.True(WaitFor(Function() Ui.Log(main).Contains("ERROR> ")), Ui.Log(main))
        Assert.False(ADComm.IsConnectedSio)
        Assert.Equal("Connect Device", Text(main, "BtnComm"))
        Close(main)
    End Sub
End Class

''' <summary>
''' Choosing index 1 runs BtnNetReflash_Click, which clears the list, writes port 49152 and searches
''' for 2000 ms on its own thread.
''' </summary>
Public Class NetSearchTests
    <Fact>
    Public Sub NetInterfaceListsTheReaderOnceAndConnects()
        Using reader As New StandIn("--address 7 --version 2.1.0")
            Dim main As FormMain = ShowMain()
            Dim dialog As FormConnect = OpenForm(Of FormConnect)()
            Run(Sub() Find(Of ComboBox)(dialog, "CmbCommChoice").SelectedIndex = 1)
            Dim ip As ComboBox = Find(Of ComboBox)(dialog, "CmbRemoteIP")
            ' Only the first reply auto-selects index 0, so this waits for that reply.
            Assert.True(WaitFor(Function() ip.SelectedIndex = 0))
            ' The reader's four modules answer; its address is listed once.
            Threading.Thread.Sleep(500)
            Assert.Equal({StandIn.Host}, Run(Function() ip.Items.Cast(Of Object)().Select(Function(i) i.ToString()).ToArray()))
            Assert.Equal(StandIn.Host, Run(Function() ip.Text))
            ' StandIn.Port equals the 49152 that the refresh writes, so the default port is
            ' checked without being typed.
            Assert.Equal(StandIn.Port.ToString(), Text(dialog, "TxtRemotePort"))
            Click(dialog, "BtnOK")
            Assert.True(WaitFor(Function() main.Text.EndsWith("Address: 7]")), Run(Function() main.Text))
            Close(main)
        End Using
    End Sub
End Class
