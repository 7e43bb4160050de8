Imports System
Imports System.Threading
Imports System.Windows.Forms
Imports System.Collections.Generic
Imports BelleTo.Rcp
Imports BelleTo.Sio

Public Class ADComm
#Region "成员变量"
    ''' <summary>
    ''' Serial I/O (Usb、NetWork or Com)
    ''' </summary>
    Public Shared SioBase As SioBase
    ''' <summary>
    ''' Type of Serial I/O (USB、NetWork or Com)
    ''' </summary>
    Public Shared CommType As Integer = 0
    ''' <summary>
    ''' Values of CommType, as InitSio takes them
    ''' </summary>
    Public Enum eCommType
        USBSerial = 0
        SerialPort = 2
    End Enum
#End Region

#Region "Static Function"
    ''' <summary>
    ''' AppendTrace" 交互跟踪信息" 从底部添加，并自动滚动到最后一行
    ''' </summary>
    ''' <param name="text">"交互跟踪信息"</param>
    ''' <param name="richTextBox">放置"交互跟踪信息"的组件</param>
    Public Shared Sub AppendTrace(ByVal text As String, ByRef richTextBox As RichTextBox)
        Try
            ' The caret is moved to the end first, so the text is added at the bottom even if
            ' the user has clicked elsewhere in the box.
            richTextBox.SelectionStart = richTextBox.TextLength
            richTextBox.SelectionLength = 0
            richTextBox.AppendText(text + System.Environment.NewLine)
            richTextBox.SelectionStart = richTextBox.TextLength
            richTextBox.SelectionLength = 0
            richTextBox.ScrollToCaret()
        Catch ex As Exception
            ' Failures are only written to the console, so a trace error never stops the
            ' caller.
            Console.WriteLine(ex.ToString())
        End Try
    End Sub
#End Region

#Region "Sio"
    ''' <summary>
    ''' The type of Events for the Status of Sio
    ''' </summary>
    Public Shared Event OnStatus As StatusEventHandler
    ''' <summary>
    ''' The type of Event for the Received of Sio
    ''' </summary>
    Public Shared Event OnReceived As ReceivedEventHandler

    ''' <summary>
    ''' Is Sio Connected
    ''' </summary>
    Public Shared ReadOnly Property IsConnectedSio() As Boolean
        Get
            ' Any failure while reading the link state counts as disconnected.
            Try
                If SioBase Is Nothing Then
                    Return False
                End If

                If SioBase.bConnected = False Then
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Load OnStatus and OnReceived Events from SioBase
    ''' </summary>
    Protected Shared Sub LoadSioEvent()
        If SioBase IsNot Nothing Then
            AddHandler SioBase.OnStatus, New StatusEventHandler(AddressOf SioBase_OnStatus)
            AddHandler SioBase.OnReceived, New ReceivedEventHandler(AddressOf SioBase_OnReceived)
        End If

        ' Rcp handlers are attached and detached together with the Sio handlers, so they
        ' follow the same InitSio lifecycle.
        LoadRcpEvent()
    End Sub
    ''' <summary>
    ''' Unload OnStatus and OnReceived Events from SioBase
    ''' </summary>
    Protected Shared Sub UnloadSioEvent()
        If SioBase IsNot Nothing Then
            ' A new delegate to the same shared method compares equal, so this removes the
            ' handler added in LoadSioEvent.
            RemoveHandler SioBase.OnStatus, New StatusEventHandler(AddressOf SioBase_OnStatus)
            RemoveHandler SioBase.OnReceived, New ReceivedEventHandler(AddressOf SioBase_OnReceived)
        End If

        UnloadRcpEvent()
    End Sub

    ''' <summary>
    ''' Sio Event: triggered when the status of SioBase is changed.
    ''' </summary>
    Protected Shared Sub SioBase_OnStatus(ByVal sender As Object, ByVal e As StatusEventArgs)
        Try
            Select Case e.Status
                Case StatusType.Connected
                    Dim iRcvError As Integer
                    Try
                        iRcvError = Convert.ToInt32(e.Msg)
                    Catch
                    End Try
                Case StatusType.ConnectFailed
                Case StatusType.Disconnected
                Case StatusType.DisconnectFailed
            End Select

            ' Any exception, including one from an OnStatus subscriber, is swallowed here and
            ' does not reach SioBase.
            e.Id = 0
            RaiseEvent OnStatus(sender, e)
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Sio Event: triggered when SioBase receive some user data.
    ''' </summary>
    Protected Shared Sub SioBase_OnReceived(ByVal sender As Object, ByVal e As ReceivedEventArgs)
        ' Raw bytes go to RcpBase for packet parsing before subscribers of OnReceived see
        ' them.
        RcpBase.ReciveBytePkt(e.Data)

        ' Id 1 marks received-data events, and OnStatus events carry Id 0.
        e.Id = 1
        RaiseEvent OnReceived(sender, e)
    End Sub
    ''' <summary>
    ''' Initialize Sio
    ''' The type of Serial I/O You want to use, it can be USB, SerialPort or TCP
    ''' </summary>
    ''' <param name="comm"></param>
    Public Shared Sub InitSio(ByVal comm As Integer)
        ' Handlers are detached and the old link closed before SioBase is replaced, so the
        ' previous instance stops raising events here. Repeated calls do not attach duplicate
        ' handlers.
        UnloadSioEvent()
        DisConnectSio()

        CommType = comm
        ' 0 is USB, 1 is network, 2 is serial. Any other value keeps the previous, now
        ' disconnected, SioBase.
        Select Case CommType
            Case 0
                SioBase = New SioUsb()
            Case 1
                SioBase = New SioNet()
            Case 2
                SioBase = New SioCom()
        End Select
        LoadSioEvent()
        ' Resets the reply and device flags so state from the earlier link is not carried
        ' over.
        InitRcp()
    End Sub

    ''' <summary>
    ''' Connect to Reader
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function ConnectSio(ByVal hostname As String, ByVal port As Integer) As Boolean
        ' An existing connection is kept, and hostname and port are ignored. InitSio must have
        ' run first, because SioBase is used without a null check.
        If IsConnectedSio Then
            Return IsConnectedSio
        End If

        Return SioBase.Connect(hostname, port)
    End Function
    ''' <summary>
    ''' Disconnect from Reader
    ''' </summary>
    Public Shared Sub DisConnectSio()
        If SioBase IsNot Nothing Then
            SioBase.DisConnect()
        End If
    End Sub

    ''' <summary>
    ''' Send data to Reader
    ''' </summary>
    ''' <param name="bytes">data</param>
    ''' <returns></returns>
    Public Shared Function Send(ByVal bytes() As Byte) As Boolean
        ' Returns False without touching SioBase when there is no link.
        If Not IsConnectedSio Then
            Return False
        End If

        Return SioBase.Send(bytes)
    End Function
#End Region

#Region "Rcp"
    ' Singleton
    Public Shared RcpBase As New RcpBase()
    Public Shared Event TxRspParsed As ProtocolEventHandler
    Public Shared Event RxRspParsed As ProtocolEventHandler

    Public Shared Property IsGetInfomation() As Boolean = False
    Public Shared Property IsConnectedDevice() As Boolean = False
    ''' <summary>
    ''' Rcp Recive Flag
    ''' </summary>
    Protected Shared RcpRecvFlag As Boolean = False

    ''' <summary>
    ''' tag manager
    ''' </summary>
    Public Shared TagsList As New TagsTable()
    ''' <summary>
    ''' Initialize rcp used rcpRecvFlag
    ''' </summary>
    Protected Shared Sub InitRcp()
        RcpRecvFlag = False
        IsGetInfomation = False
        IsConnectedDevice = False
    End Sub

    ''' <summary>
    ''' Load TxRspParsed and RxRspParsed Events from RcpBase
    ''' </summary>
    Protected Shared Sub LoadRcpEvent()
        If RcpBase IsNot Nothing Then
            AddHandler RcpBase.TxRspParsed, New ProtocolEventHandler(AddressOf RcpBase_TxRspParsed)
            AddHandler RcpBase.RxRspParsed, New ProtocolEventHandler(AddressOf RcpBase_RxRspParsed)
        End If
    End Sub

    ''' <summary>
    ''' Unload TxRspParsed and RxRspParsed Events from RcpBase
    ''' </summary>
    Protected Shared Sub UnloadRcpEvent()
        If RcpBase IsNot Nothing Then
            RemoveHandler RcpBase.TxRspParsed, New ProtocolEventHandler(AddressOf RcpBase_TxRspParsed)
            RemoveHandler RcpBase.RxRspParsed, New ProtocolEventHandler(AddressOf RcpBase_RxRspParsed)
        End If
    End Sub

    ''' <summary>
    ''' Rcp Event: triggered when the send Protocol is parsed completely
    ''' </summary>
    Protected Shared Sub RcpBase_TxRspParsed(ByVal sender As Object, ByVal e As ProtocolEventArgs)
        RaiseEvent TxRspParsed(sender, e)
    End Sub

    ''' <summary>
    ''' Rcp Event: triggered when the receive protocol is parsed completely
    ''' </summary>
    Protected Shared Sub RcpBase_RxRspParsed(ByVal sender As Object, ByVal e As ProtocolEventArgs)
        RcpRecvFlag = True
        IsConnectedDevice = True
        ' Any parsed reply marks the device as connected. Only a code &H82 reply whose type
        ' has low seven bits zero and whose length exceeds 30 counts as device information.
        ' For example, Type &H80 And &H7F gives 0.
        Select Case e.Protocol.Code
            Case &H82
                Dim cmd As Integer = e.Protocol.Type And &H7F
                If e.Protocol.Length > 30 And cmd = &H0 Then
                    IsGetInfomation = True
                End If
        End Select
        RaiseEvent RxRspParsed(sender, e)
    End Sub

    ''' <summary>
    ''' Send Rcp Protocol: Based on Sio, The Rcp Protocol is packaged to the user data, and waiting the 
    ''' response Protocol. It is a reentry function, support to cumulative looping.
    ''' </summary>
    ''' <param name="protocolPacket">the instance of request protocol packet</param>
    ''' <returns>whether a response protocol packet was received</returns>
    Public Shared Function SendProtocol(ByVal protocolPacket As ProtocolPacket) As Boolean
        ' Waits at most 20 polls of 20 ms, about 400 ms, for any parsed reply, then returns
        ' the flag. It is False when the link is down.
        If IsConnectedSio Then
            ' RcpRecvFlag is set only by RcpBase_RxRspParsed. Any parsed reply ends the wait,
            ' even one that does not answer this request. It is cleared before the frame is sent,
            ' so a reply handled at once counts.
            RcpRecvFlag = False
            RcpBase.ShowBytePack(protocolPacket)
            Send(protocolPacket.ToArray())

            Dim n As Integer = 20
            While Not RcpRecvFlag
                Thread.Sleep(20)
                ' DoEvents keeps the form responsive during the wait. It can also run another
                ' handler that calls SendProtocol again before this one returns.
                Application.DoEvents()
                n -= 1
                If n <= 0 Then
                    Exit While
                End If
            End While
            Return RcpRecvFlag
        End If

        Return False
    End Function
    ''' <summary>
    ''' 设备获取通用信息，主要用于检验工作
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function GetBaseInformation() As Boolean
        ' Unlike the other commands, this packet is built without RcpBase.Address.
        Dim protocol As New ProtocolPacket(&H82, &H32)
        Return SendProtocol(protocol)
    End Function
    ''' <summary>
    ''' 设备获取基本参数
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function GetBaseParams() As Boolean
        Dim protocol As New ProtocolPacket(RcpBase.Address, &H81, &H32)
        Return SendProtocol(protocol)
    End Function
    ''' <summary>
    ''' 设置基本参数
    ''' </summary>
    ''' <param name="bytes">基本参数</param>
    ''' <returns></returns>
    Public Shared Function SetBaseParams(ByVal bytes() As Byte) As Boolean
        Dim protocol As New ProtocolPacket(RcpBase.Address, &H81, &H31, bytes)
        Return SendProtocol(protocol)
    End Function
    ''' <summary>
    ''' 开始点名
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function InventoryTags() As Boolean
        Dim protocol As New ProtocolPacket(RcpBase.Address, &H20, &H0)
        Return SendProtocol(protocol)
    End Function
    ''' <summary>
    ''' 卡片过滤(按EPC)
    ''' </summary>
    ''' <param name="epcBytes">EPC</param>
    ''' <returns></returns>
    Public Shared Function SelectMatchEpc(ByVal epcBytes() As Byte) As Boolean
        ' The EPC must be 1 to 16 bytes. Anything else is rejected before sending.
        If (epcBytes Is Nothing OrElse epcBytes.Length = 0 OrElse epcBytes.Length > 16) Then
            Return False
        End If

        ' The parameter is mode byte, EPC length, then EPC bytes. A 12-byte EPC gives 14
        ' parameter bytes.
        Dim Param As New List(Of Byte)()
        ' Mode "I" sends 0, and every other mode sends 2.
        If (RcpBase.Mode.Equals("I"c)) Then
            Param.Add(&H0)
        Else
            'ISO18000-6B
            Param.Add(&H2)
        End If

        Param.Add(CByte(epcBytes.Length))
        Param.AddRange(epcBytes)

        Dim protocol As New ProtocolPacket(RcpBase.Address, &H2D, &H0, Param.ToArray())
        Return SendProtocol(protocol)
    End Function
    ''' <summary>
    ''' 解除选择（解除卡片过滤）
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function UnSelectMatchEpc() As Boolean
        Dim param As New List(Of Byte)()
        If (RcpBase.Mode.Equals("I"c)) Then
            param.Add(&H0) 'ISO18000-6C
        Else
            param.Add(&H2) 'ISO18000-6B
        End If
        ' A length of 0 with no EPC bytes clears the filter set by SelectMatchEpc.
        param.Add(0)

        Dim protocol As New ProtocolPacket(RcpBase.Address, &H2D, &H0, param.ToArray())
        Return SendProtocol(protocol)
    End Function
    ''' <summary>
    ''' 工作方式设置
    ''' </summary>
    ''' <param name="isStart">true: 开始连续工作, false: 结束连续工作</param>
    ''' <returns></returns>
    Public Shared Function ControlAutoReadTags(ByVal isStart As Boolean) As Boolean
        Dim param As New List(Of Byte)()
        ' A single byte: 1 starts continuous reading and 0 stops it.
        If isStart Then
            param.Add(1)
        Else
            param.Add(0)
        End If
        Dim protocol As New ProtocolPacket(RcpBase.Address, &H34, &H0, param.ToArray())
        Return SendProtocol(protocol)
    End Function
    ''' <summary>
    ''' 获取功率
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function GetPower() As Boolean
        Dim protocol As New ProtocolPacket(RcpBase.Address, &H50, &H0)
        Return SendProtocol(protocol)
    End Function
    ''' <summary>
    ''' 设置功率
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function SetPower(ByVal power As Byte) As Boolean
        Dim param As New List(Of Byte)()
        ' The power byte is sent unchanged, with no range check here.
        param.Add(power)

        Dim protocol As New ProtocolPacket(RcpBase.Address, &H51, &H0, param.ToArray())
        Return SendProtocol(protocol)
    End Function
#End Region
End Class
