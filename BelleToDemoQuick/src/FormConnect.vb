' A connection dialog that lets the user choose USB, network or serial, fills the matching device
' list, and on OK hands the chosen target to ADComm. The mode combo box decides which group box is
' visible and, through InitComm, runs that mode's refresh handler, so each change of mode scans
' again. Network discovery runs on its own thread, which broadcasts, waits in 100 ms steps and
' then closes the broadcaster. Replies come back through NetBroadcast_NetEvent on the form's
' thread. The form and that thread share mNetSearchExit, which ends the wait early once the dialog
' closes.
Imports BelleTo.Sio

''' <summary>
''' 连接设置
''' </summary>
''' <remarks>
''' <para>连接设置包含了连接方式选择, 参数设置, 数据友好相应</para>
''' </remarks>
Public Class FormConnect

    ''' <summary>
    ''' Index 0 is USB, 1 is network and 2 is serial, matching the mode combo box; any other index
    ''' does nothing. An exception from a refresh is written to the console and not passed to the
    ''' caller.
    ''' </summary>
    Public Sub InitComm(ByVal index As Integer)
        Try
            Select Case index
                Case 0
                    BtnUsbReflash_Click(BtnUsbReflash, New EventArgs())
                Case 1
                    BtnNetReflash_Click(BtnNetReflash, New EventArgs())
                Case 2
                    BtnSerialReflash_Click(BtnSerialReflash, New EventArgs())
            End Select
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Setting index 0 raises SelectedIndexChanged when the index was not already 0, which shows
    ''' the USB panel and runs the USB scan.
    ''' </summary>
    Private Sub FormConnect_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        CmbCommChoice.SelectedIndex = 0
        Me.Height = 250
    End Sub

    ''' <summary>
    ''' 网络设备搜索退出标志位
    ''' </summary>
    ''' <remarks></remarks>
    Private mNetSearchExit As Boolean = False

    ''' <summary>
    ''' Setting the flag lets a running search thread leave its wait within about 100 ms instead of
    ''' waiting out its full time.
    ''' </summary>
    Private Sub FormConnect_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        mNetSearchExit = True
    End Sub

    ''' <summary>
    ''' Each case hides the other two group boxes before showing its own, so only one panel is ever
    ''' visible.
    ''' </summary>
    Private Sub CmbCommChoice_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmbCommChoice.SelectedIndexChanged
        Select Case CmbCommChoice.SelectedIndex
            Case 0
                GrbCommNet.Visible = False
                GrbCommSerial.Visible = False
                GrbCommUsb.Visible = True
            Case 1
                GrbCommUsb.Visible = False
                GrbCommSerial.Visible = False
                GrbCommNet.Visible = True
            Case 2
                GrbCommNet.Visible = False
                GrbCommUsb.Visible = False
                GrbCommSerial.Visible = True
        End Select
        InitComm(CmbCommChoice.SelectedIndex)
    End Sub

    ''' <summary>
    ''' The selected item is a KeyValuePair from the bound dictionary. Its Value goes into
    ''' TxtUsbPath, which BtnOK_Click passes as the USB target. The index is negative when the list
    ''' is empty.
    ''' </summary>
    Private Sub CmbUsbName_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmbUsbName.SelectedIndexChanged
        If CmbUsbName.SelectedIndex < 0 Then Exit Sub
        TxtUsbPath.Text = CType(CmbUsbName.SelectedItem, KeyValuePair(Of String, String)).Value
    End Sub

    ''' <summary>
    ''' The dictionary's keys are shown and its values kept as item values. A new BindingSource
    ''' replaces the previous list on every refresh.
    ''' </summary>
    Private Sub BtnUsbReflash_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnUsbReflash.Click
        Dim Dic As New Dictionary(Of String, String)
        SioUsb.GetHidDeviceList(Dic)

        CmbUsbName.DataSource = New BindingSource(Dic, Nothing)
        CmbUsbName.DisplayMember = "Key"
        CmbUsbName.ValueMember = "Value"
    End Sub

    ''' <summary>
    ''' DeviceOn adds the reporting IP. SearchStart disables the refresh button so a second search
    ''' cannot overlap. Ready, Closed or ErrorOccurred enable it again.
    ''' </summary>
    Private Sub NetBroadcast_NetEvent(ByVal sender As Object, ByVal e As BelleTo.Net.NetEventArgs)
        ' NetEvent may be raised off the UI thread, so Invoke moves the work onto the form's
        ' thread, where the combo box and button may be touched. Once the dialog has closed, its
        ' window is gone and Invoke throws: a reply that comes after that is dropped.
        Try
            Me.Invoke(New MethodInvoker(Sub()
                                            Try
                                                If e.Status = Net.NetState.DeviceOn Then
                                                    Dim Param As Net.NetParam = CType(e.Param, Net.NetParam)
                                                    If Param Is Nothing Then Exit Sub
                                                    '更新下拉列表
                                                    ' A device that answers more than once is listed
                                                    ' only once.
                                                    If Not CmbRemoteIP.Items.Contains(Param.IP) Then CmbRemoteIP.Items.Add(Param.IP)
                                                    ' Selecting the first address found fills
                                                    ' CmbRemoteIP.Text, which BtnOK_Click uses as the
                                                    ' network target.
                                                    If CmbRemoteIP.Items.Count > 0 And CmbRemoteIP.SelectedIndex < 0 Then CmbRemoteIP.SelectedIndex = 0
                                                ElseIf e.Status = Net.NetState.SearchStart Then
                                                    BtnNetReflash.Enabled = False
                                                ElseIf e.Status = Net.NetState.Ready Or e.Status = Net.NetState.Closed Or e.Status = Net.NetState.ErrorOccurred Then
                                                    BtnNetReflash.Enabled = True
                                                End If
                                            Catch ex As Exception
                                            End Try
                                        End Sub))
        Catch ex As InvalidOperationException
        End Try
    End Sub

    ''' <summary>
    ''' The object argument is the delay in milliseconds boxed by Thread.Start. For 2000 the loop
    ''' sleeps 20 times for 100 ms, and it checks the exit flag after each sleep. An exception from
    ''' Broadcast is swallowed, but the Finally cleanup still runs.
    ''' </summary>
    Private Sub NetSearchDoWork(ByVal obj As Object)
        Dim Netcom As New Net.NetBroadcast
        AddHandler Netcom.NetEvent, AddressOf NetBroadcast_NetEvent
        Try
            Netcom.Broadcast()
            Dim DelayMS As Integer = CInt(obj)
            While (DelayMS > 0)
                DelayMS -= 100 '点击退出计时操作
                System.Threading.Thread.Sleep(100)
                If (mNetSearchExit = True) Then Exit While
            End While
        Catch ex As Exception
        Finally
            ' Removing the handler, then closing the broadcaster, stop further discovery replies and
            ' the close's own events from reaching the form, which may be closed by now.
            If Netcom IsNot Nothing Then
                RemoveHandler Netcom.NetEvent, AddressOf NetBroadcast_NetEvent
                Netcom.Close()
                Netcom = Nothing
            End If
        End Try
    End Sub

    Private Sub NetSearch(ByVal delayms As Integer)
        ' Closing the dialog set the exit flag; a new search waits its whole time again.
        mNetSearchExit = False
        ' Each search gets its own new thread, so the click handler returns at once and the UI
        ' stays responsive.
        Dim Thread As New System.Threading.Thread(AddressOf NetSearchDoWork)
        Thread.Start(delayms)
    End Sub

    Private Sub BtnNetReflash_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnNetReflash.Click
        ' Old addresses are cleared so only devices answering this search are listed. The port is
        ' reset to 49152.
        CmbRemoteIP.Items.Clear()
        TxtRemotePort.Text = "49152"
        NetSearch(2000)  '更新下拉列表, 在下拉列表控件Items获取后, 同时更新Text
    End Sub

    ''' <summary>
    ''' The first port found is selected when there is any. The line settings are reset to 57600
    ''' baud, parity entry 0, 8 data bits and 1 stop bit.
    ''' </summary>
    Private Sub BtnSerialReflash_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSerialReflash.Click
        CmbPortName.Items.Clear()
        CmbPortName.Items.AddRange(SioCom.GetPortNames)
        If CmbPortName.Items.Count > 0 Then CmbPortName.SelectedIndex = 0

        CmbBaudrate.Text = "57600"
        CmbParity.SelectedIndex = 0
        CmbDataBit.Text = "8"
        CmbStopBit.Text = "1"
    End Sub

    ''' <summary>
    ''' InitSio is called with the mode before ConnectSio. ConnectSio's second argument is 0 for
    ''' USB, the port for network and the baud rate for serial. Non-numeric port or baud text makes
    ''' Convert.ToInt32 throw before Close, so the dialog stays open.
    ''' </summary>
    Private Sub BtnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOK.Click
        Dim index As Integer = CmbCommChoice.SelectedIndex
        ADComm.InitSio(index)
        Select Case index
            Case 0
                ADComm.ConnectSio(TxtUsbPath.Text, 0)
            Case 1
                ADComm.ConnectSio(CmbRemoteIP.Text, Convert.ToInt32(TxtRemotePort.Text))
            Case 2
                ADComm.ConnectSio(CmbPortName.Text, Convert.ToInt32(CmbBaudrate.Text))
        End Select
        Me.Close()
    End Sub

    ''' <summary>
    ''' 关闭窗口
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        ' Closing this way still raises FormClosing, so any running network search is told to
        ' stop.
        Me.Close()
    End Sub
End Class
