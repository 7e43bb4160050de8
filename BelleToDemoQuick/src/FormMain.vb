''' <summary>
''' Runs a demo window for a tag reader. On load it wires the ADComm events, binds the tag list box
''' to ADComm.TagsList.Table and opens the connect dialog. Button handlers send requests through
''' ADComm, either with its helper calls or, for read and write, by building ProtocolPacket payloads
''' directly. Replies arrive on RxRspParsed, are moved onto the UI thread and passed to ParseRsp,
''' which switches on the response code to update controls, the tag table and the window title.
''' selectAction is the only state kept between a select or unselect request and its reply.
''' </summary>
Public Class FormMain

    Private selectAction As Integer = 0

    Private Sub FormMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        InitADComm()

        ' The form is shown before the defaults are set, so the main window is already visible
        ' behind the modal connect dialog opened below.
        Me.Show()
        Me.CmbMem.SelectedIndex = 1
        TxtStart.Text = "2"
        TxtLength.Text = "6"

        ' BeginInvoke queues the simulated BtnComm click until after Load returns, so the connect
        ' dialog opens once the window has finished appearing rather than inside the Load event.
        Me.BeginInvoke(New MethodInvoker(Sub()
                                             Application.DoEvents()
                                             BtnComm_Click(BtnComm, New EventArgs())
                                         End Sub))
    End Sub

#Region "ADComm Proc..."

    Private Sub InitADComm()
        AddHandler ADComm.OnStatus, AddressOf ADComm_OnStatus
        AddHandler ADComm.TxRspParsed, AddressOf ADComm_TxRspParsed
        AddHandler ADComm.RxRspParsed, AddressOf ADComm_RxRspParsed
        ' Binding to the table means every row added by TagsTableInsert in ParseRsp shows up in
        ' the list box without further code, with the EPC column as the visible text.
        Me.LbxEpcList.DataSource = ADComm.TagsList.Table
        Me.LbxEpcList.DisplayMember = "EPC"
    End Sub

    Private Sub ADComm_OnStatus(ByVal sender As Object, ByVal e As BelleTo.Sio.StatusEventArgs)
        Try
            ' Invoke runs the status handling synchronously on the UI thread, so each trace line
            ' is written before the button caption is refreshed below.
            Me.Invoke(New MethodInvoker(Sub()
                                            Dim value As Integer
                                            Select Case e.Status
                                                Case Sio.StatusType.Connected
                                                    Try
                                                        value = Convert.ToInt32(e.Msg)
                                                    Catch
                                                    End Try

                                                    ADComm.AppendTrace("CONNECTED OK> " & e.Msg & "(" & sender.ToString & ")", Me.RtxtRes)
                                                    ' Right after the link reports Connected, the device
                                                    ' information and base parameters are requested, so
                                                    ' the title bar and the work-mode panels can fill in
                                                    ' without a button press.
                                                    ADComm.GetBaseInformation()
                                                    ADComm.GetBaseParams()
                                                Case Sio.StatusType.ConnectFailed
                                                    ADComm.AppendTrace("ERROR> " & e.Msg & "(" & sender.ToString & ")", Me.RtxtRes)
                                                Case Sio.StatusType.Disconnected
                                                    ADComm.AppendTrace("DISCONNECT OK> " & e.Msg & "(" & sender.ToString & ")", Me.RtxtRes)
                                                Case Sio.StatusType.DisconnectFailed
                                                    ADComm.AppendTrace("ERROR> " & e.Msg & "(" & sender.ToString & ")", Me.RtxtRes)
                                            End Select
                                        End Sub))
            ' The caption has three states. With the port open and the device answering it reads
            ' "DisConnect Device". With only the port open it reads "DisConnect Communcation".
            ' Otherwise it reads "Connect Device". The same rule is repeated in ParseRsp for code
            ' &H82.
            Me.BeginInvoke(New MethodInvoker(Sub()
                                                 If ADComm.IsConnectedSio Then
                                                     If ADComm.IsConnectedDevice Then
                                                         Me.BtnComm.Text = "DisConnect Device"
                                                     Else
                                                         Me.BtnComm.Text = "DisConnect Communcation"
                                                     End If
                                                 Else
                                                     Me.BtnComm.Text = "Connect Device"
                                                 End If
                                             End Sub))

        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub ADComm_TxRspParsed(sender As Object, e As BelleTo.Rcp.ProtocolEventArgs)
        ADComm.AppendTrace("Tx> " & Net.NetConvert.ByteArrayToHexString(e.Data), RtxtRes)
    End Sub

    Private Sub ADComm_RxRspParsed(sender As Object, e As BelleTo.Rcp.ProtocolEventArgs)
        ' Returning early avoids calling BeginInvoke on a form that no longer has a handle.
        If Me.IsDisposed Then
            Return
        End If

        ' On the UI thread the reply is handled at once. From any other thread it is queued with
        ' BeginInvoke, so the thread delivering the reply does not wait for the UI.
        If Not Me.InvokeRequired Then
            ADComm.AppendTrace("Rx> " & Net.NetConvert.ByteArrayToHexString(e.Data), RtxtRes)
            ParseRsp(e.Protocol)
        Else
            Me.BeginInvoke(New MethodInvoker(Sub()
                                                 Try
                                                     ADComm.AppendTrace("Rx> " & Net.NetConvert.ByteArrayToHexString(e.Data), RtxtRes)
                                                     ParseRsp(e.Protocol)
                                                 Catch ex As Exception
                                                     Console.WriteLine(ex.ToString)
                                                 End Try
                                             End Sub))
        End If
    End Sub

    Private Sub ParseRsp(protocol As Rcp.ProtocolPacket)
        ' Each case compares only the low seven bits of Type, so two Type values that differ only
        ' in the top bit take the same branch.
        Select Case protocol.Code
            Case &H20
                ' Only Type 5 or 2 carries a tag here. Each parsed tag is inserted into the bound
                ' table, and the title shows the inventory count against the total.
                If (protocol.Type And &H7F) = &H5 Or (protocol.Type And &H7F) = &H2 Then
                    Dim tagInfo As Rcp.TagInfo = ADComm.RcpBase.ParsePacket(protocol)
                    ADComm.TagsList.TagsTableInsert(tagInfo)
                    Me.LblEpcListTitle.Text = "Inventory / All [" & ADComm.TagsList.InventoryTags.ToString() & " / " & ADComm.TagsList.AllTags.ToString() & "]"
                End If

            Case &H21
                ' Code &H21 answers the read packet built in BtnRead_Click. Its data string
                ' replaces the contents of TxtDataHex, which that click cleared beforehand.
                If (protocol.Type And &H7F) = &H0 Or (protocol.Type And &H7F) = &H2 Then
                    Dim tagInfo As BelleTo.Rcp.TagInfo = ADComm.RcpBase.ParsePacket(protocol)
                    TxtDataHex.Text = tagInfo.DataString
                End If

            Case &H22
                If (protocol.Type And &H7F) = &H0 Then
                End If

            Case &H2C

            Case &H2D
                If (protocol.Type And &H7F) = &H0 Then
                    ' selectAction tells which request this reply confirms. After a select (0) the
                    ' EPC box locks, Select is disabled and Unselect enabled. After an unselect
                    ' (1) the reverse holds.
                    TxtSelectTag.ReadOnly = (Me.selectAction = 0)
                    BtnSelectTag.Enabled = (Me.selectAction = 1)
                    BtnUnselectTag.Enabled = (Me.selectAction = 0)
                End If

            Case &H50
                If (protocol.Type And &H7F) = &H0 Then
                    If (protocol.Length > 0) Then
                        ' Only the first payload byte is shown.
                        MessageBox.Show(String.Format("TxPower : {0}", protocol.Payload(0)))
                    End If
                End If

            Case &H81
                If (protocol.Type And &H7F) = &H0 Then
                    If (protocol.Length > 0) Then
                        BtnChangeWorkMode.Enabled = True
                        ' Payload byte 1 is the work mode: 0 means command mode, which enables
                        ' Inventory; any other value enables the auto-read panel instead. It is read
                        ' from the payload, since Mono reports the panels as disabled while the
                        ' connect dialog is modal.
                        PnlCommandRead.Enabled = (protocol.Payload(1) = 0)
                        PnlAutoRead.Enabled = (protocol.Payload(1) <> 0)

                        If protocol.Payload(1) = 0 Then
                            BtnChangeWorkMode.Text = "Switch to Active"
                        Else
                            BtnChangeWorkMode.Text = "Switch to Command"
                        End If

                    Else
                        ' An empty reply is answered by asking for the base parameters again.
                        ADComm.GetBaseParams()
                    End If
                End If

            Case &H82
                If ADComm.IsConnectedSio Then
                    If ADComm.IsConnectedDevice Then
                        Me.BtnComm.Text = "DisConnect Device"
                    Else
                        Me.BtnComm.Text = "DisConnect Communcation"
                    End If
                Else
                    Me.BtnComm.Text = "Connect Device"
                End If

                ' Type, version and address are appended only once ADComm reports the information
                ' has been received. Otherwise the title stays "Quick Demo".
                Dim str As String = "Quick Demo"
                If ADComm.IsGetInfomation Then
                    str = str & " - [Type:" & ADComm.RcpBase.Mode & ADComm.RcpBase.Type & ADComm.RcpBase.Class & " - Version:" & ADComm.RcpBase.Version & " - Address: " & ADComm.RcpBase.Address.ToString & "]"
                End If
                Me.Text = str

                Me.BtnGetBaseParam.Enabled = True
                Me.BtnGetTxPwer.Enabled = True

        End Select
    End Sub

    ''' <summary>
    ''' Works as a toggle: an open link is closed, and otherwise the modal connect dialog is shown.
    ''' </summary>
    Private Sub BtnComm_Click(sender As Object, e As EventArgs) Handles BtnComm.Click

        If ADComm.IsConnectedSio Then
            ADComm.DisConnectSio()
        Else
            FormConnect.ShowDialog()
        End If

    End Sub

    Private Sub LbxEpcList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LbxEpcList.SelectedIndexChanged
        ' While a tag is selected the box is read-only, so picking another list entry does not
        ' overwrite the selected EPC.
        If TxtSelectTag.ReadOnly Then
            Return
        Else
            TxtSelectTag.Text = LbxEpcList.Text
        End If
    End Sub

    Private Sub BtnEpcListClear_Click(sender As Object, e As EventArgs) Handles BtnEpcListClear.Click
        ADComm.TagsList.Clear()
        LblEpcListTitle.Text = "Inventory / All [" & ADComm.TagsList.InventoryTags.ToString() & " / " & ADComm.TagsList.AllTags.ToString() & "]"
    End Sub

    Private Sub BtnGetBaseInfo_Click(sender As Object, e As EventArgs) Handles BtnGetBaseInfo.Click
        ADComm.GetBaseInformation()
    End Sub

    Private Sub BtnGetBaseParam_Click(sender As Object, e As EventArgs) Handles BtnGetBaseParam.Click
        ADComm.GetBaseParams()
    End Sub

    ''' <summary>
    ''' Sends two bytes. The first is a code picked from the connection type: 9 for SerialPort, 1
    ''' for USBSerial, 6 for anything else. The second is the opposite of the current mode.
    ''' </summary>
    Private Sub BtnChangeWorkMode_Click(sender As Object, e As EventArgs) Handles BtnChangeWorkMode.Click
        Dim baudrate As Byte
        Select Case ADComm.CommType
            Case ADComm.eCommType.SerialPort
                baudrate = 9
            Case ADComm.eCommType.USBSerial
                baudrate = 1
            Case Else
                baudrate = 6
        End Select

        Dim workmode As Byte
        ' An enabled command panel means command mode (0), so 1 is requested; otherwise 0 is.
        If PnlCommandRead.Enabled Then
            workmode = 1
        Else
            workmode = 0
        End If

        ADComm.SetBaseParams(New Byte() {baudrate, workmode})
    End Sub

    Private Sub BtnGetTxPwer_Click(sender As Object, e As EventArgs) Handles BtnGetTxPwer.Click
        ADComm.GetPower()
    End Sub

    Private Sub BtnInventory_Click(sender As Object, e As EventArgs) Handles BtnInventory.Click
        ' The table is cleared before a new inventory, so the counts in the title start from zero.
        ADComm.TagsList.Clear()
        ADComm.InventoryTags()
    End Sub

    Private Sub BtnPauseAuto_Click(sender As Object, e As EventArgs) Handles BtnPauseAuto.Click
        ' Pausing hands control back to the command panel, and continuing disables it again. The
        ' panel's Enabled state is what BtnChangeWorkMode_Click reads as the current mode.
        PnlCommandRead.Enabled = True
        ADComm.ControlAutoReadTags(False)
    End Sub

    Private Sub BtnContinueAuto_Click(sender As Object, e As EventArgs) Handles BtnContinueAuto.Click
        PnlCommandRead.Enabled = False
        ADComm.ControlAutoReadTags(True)
    End Sub

    Private Sub BtnSelectTag_Click(sender As Object, e As EventArgs) Handles BtnSelectTag.Click
        ' selectAction is set before the request goes out, so the &H2D reply in ParseRsp knows it
        ' confirms a select.
        selectAction = 0
        Dim tosearch() As Byte = Net.NetConvert.HexStringToByteArray(TxtSelectTag.Text)
        ' An empty or unparsable EPC sends nothing.
        If (tosearch Is Nothing OrElse tosearch.Length = 0) Then
            Return
        Else
            ADComm.SelectMatchEpc(tosearch)
        End If
    End Sub

    Private Sub BtnRead_Click(sender As Object, e As EventArgs) Handles BtnRead.Click
        Me.TxtDataHex.Text = String.Empty

        '[ACPW | MEM | SA | LEN]
        Dim AP As Byte() = Net.NetConvert.HexStringToByteArray(Me.TxtAccessPwd.Text)
        ' The combo box index is sent as the memory bank byte. With the default index 1 set in
        ' Load, MEM is 1.
        Dim MEM As Byte = CByte(Me.CmbMem.SelectedIndex)
        ' These are narrowing conversions, so values above 255 raise an OverflowException and
        ' non-numeric text raises a FormatException before anything is sent. The Load defaults
        ' give SA 2 and LEN 6.
        Dim SA As Byte = Convert.ToInt32(TxtStart.Text)
        Dim LEN As Byte = Convert.ToInt32(TxtLength.Text)

        Dim payload As New List(Of Byte)
        ' The access password goes first at whatever length the hex text parses to, followed by
        ' one byte each for MEM, SA and LEN.
        payload.AddRange(AP)
        payload.Add(MEM)
        payload.Add(SA)
        payload.Add(LEN)

        Dim protocol As BelleTo.Rcp.ProtocolPacket
        protocol = New BelleTo.Rcp.ProtocolPacket(ADComm.RcpBase.Address, &H21, &H0, payload.ToArray)
        ADComm.SendProtocol(protocol)

    End Sub

    Private Sub BtnWrite_Click(sender As Object, e As EventArgs) Handles BtnWrite.Click
        '[ACPW | MEM | SA | LEN | DATA]
        Dim AP As Byte() = Net.NetConvert.HexStringToByteArray(Me.TxtAccessPwd.Text)
        Dim MEM As Byte = CByte(Me.CmbMem.SelectedIndex)
        Dim SA As Byte = Convert.ToInt32(Me.TxtStart.Text)
        Dim LEN As Byte = Convert.ToInt32(Me.TxtLength.Text) '计算出的长度 , 或指定的写入数据长度
        Dim DATA As Byte() = Net.NetConvert.HexStringToByteArray(Me.TxtDataHex.Text)
        ' The typed length is replaced by half the data byte count. For example, a 4-byte DATA
        ' array gives LEN 2, and the text box is updated to show it.
        LEN = (DATA.Length / 2)
        Me.TxtLength.Text = LEN.ToString

        Dim payload As New List(Of Byte)
        payload.AddRange(AP)
        payload.Add(MEM)
        payload.Add(SA)
        payload.Add(LEN)
        payload.AddRange(DATA)

        Dim protocol As BelleTo.Rcp.ProtocolPacket
        ' Same layout as the read request with the data bytes appended, sent as code &H22.
        protocol = New BelleTo.Rcp.ProtocolPacket(ADComm.RcpBase.Address, &H22, &H0, payload.ToArray)
        ADComm.SendProtocol(protocol)

    End Sub

    Private Sub BtnUnselectTag_Click(sender As Object, e As EventArgs) Handles BtnUnselectTag.Click
        ' Marks the pending action as unselect, so the &H2D reply re-enables Select and unlocks
        ' the EPC box.
        selectAction = 1
        ADComm.UnSelectMatchEpc()
    End Sub

#End Region

End Class
