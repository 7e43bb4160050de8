Public Class ConnectTests
    <Fact>
    Public Sub ConnectShowsTheReaderAndDisconnects()
        Using reader As New StandIn("--address 7 --mode I --version 2.1.0")
            Dim main As FormMain = ShowMain()
            ConnectNet(StandIn.Host, StandIn.Port)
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
        ConnectNet(StandIn.Host, StandIn.Port + 1)
        Assert.True(WaitFor(Function() Ui.Log(main).Contains("ERROR> ")), Ui.Log(main))
        Assert.False(ADComm.IsConnectedSio)
        Assert.Equal("Connect Device", Text(main, "BtnComm"))
        Close(main)
    End Sub
End Class
