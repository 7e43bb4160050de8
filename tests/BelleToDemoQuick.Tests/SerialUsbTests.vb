Imports System.Diagnostics

Public Class SerialUsbTests
    ''' <summary>
    ''' The serial device path the StandIn is started on; the dialog's port box is set to it by
    ''' text.
    ''' </summary>
    Private Const Link As String = "/dev/ttyUSB9"

    ''' <summary>Chooses the Serial Interface in the open connect dialog; Refresh lists the ports.</summary>
    Private Shared Function ChooseSerial() As FormConnect
        Dim dialog As FormConnect = OpenForm(Of FormConnect)()
        ' Index 2 runs BtnSerialReflash_Click, which lists the ports and writes the defaults
        ' checked below.
        Run(Sub() Find(Of ComboBox)(dialog, "CmbCommChoice").SelectedIndex = 2)
        Return dialog
    End Function

    <Fact>
    Public Sub SerialConnectAndInventory()
        Using reader As New StandIn("--serial " & Link & " --tag E20000000000000000000001")
            Dim main As FormMain = ShowMain()
            Dim dialog As FormConnect = ChooseSerial()
            Dim settings = Run(Function() String.Join("/", {"CmbBaudrate", "CmbParity", "CmbDataBit", "CmbStopBit"}.Select(Function(n) Find(Of ComboBox)(dialog, n).Text)))
            ' These are the values the refresh writes: 57600 baud, parity index 0 shown as NONE, 8
            ' data bits and 1 stop bit.
            Assert.Equal("57600/NONE/8/1", settings)
            ' The port box is a drop-down list, so setting Text selects only if Link was listed;
            ' the next assertion checks that.
            Run(Sub() Find(Of ComboBox)(dialog, "CmbPortName").Text = Link)
            Assert.Equal(Link, Text(dialog, "CmbPortName"))
            Click(dialog, "BtnOK")
            Assert.True(WaitFor(Function() main.Text.Contains("Version")), Ui.Log(main))
            ' ConnectSio gets the port name and the baud rate, logged together as name:baud.
            Assert.Contains("CONNECTED OK> " & Link & ":57600", Ui.Log(main))
            Assert.True(WaitFor(Function() Find(Of Button)(main, "BtnChangeWorkMode").Enabled))
            Click(main, "BtnInventory")
            Assert.True(WaitFor(Function() Text(main, "LblEpcListTitle") = "Inventory / All [1 / 1]"))
            Close(main)
        End Using
    End Sub

    <Fact>
    Public Sub SerialConnectToAPortWithNoDeviceFails()
        Dim main As FormMain = ShowMain()
        Dim dialog As FormConnect
        ' The StandIn runs only while the port is chosen, so Link is listed when the dialog
        ' refreshes.
        Using reader As New StandIn("--serial " & Link)
            dialog = ChooseSerial()
            Run(Sub() Find(Of ComboBox)(dialog, "CmbPortName").Text = Link)
        End Using
        ' The device is gone, its port still chosen.
        Click(dialog, "BtnOK")
        Assert.True(WaitFor(Function() Ui.Log(main).Contains("ERROR> ")), Ui.Log(main))
        Assert.Equal("Connect Device", Text(main, "BtnComm"))
        ' ShowDialog must have returned before the main form can show the dialog again.
        ModalEnded(dialog)
        ' BtnComm opens the connect dialog modally, so its click is posted rather than awaited.
        ClickLater(main, "BtnComm")
        Assert.NotNull(OpenForm(Of FormConnect)())
        Run(Sub() dialog.Close())
        ' The next test's main form opens this dialog again.
        ModalEnded(dialog)
        Close(main)
    End Sub

    <Fact>
    Public Sub UsbConnectWithNoDeviceFails()
        Dim main As FormMain = ShowMain()
        Dim dialog As FormConnect = OpenForm(Of FormConnect)()
        ' The dialog opens on USB because FormConnect_Load sets index 0.
        Assert.Equal("USB Interface", Text(dialog, "CmbCommChoice"))
        ' With no HID device listed, CmbUsbName never sets TxtUsbPath, so OK passes whatever the
        ' box holds to ConnectSio, and that connect is expected to fail.
        Assert.Equal(0, Run(Function() Find(Of ComboBox)(dialog, "CmbUsbName").Items.Count))
        Click(dialog, "BtnOK")
        Assert.True(WaitFor(Function() Ui.Log(main).Contains("ERROR> ")), Ui.Log(main))
        Assert.False(ADComm.IsConnectedSio)
        Close(main)
    End Sub
End Class
