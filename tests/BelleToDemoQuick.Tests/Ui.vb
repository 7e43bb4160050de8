Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The program's UI thread for the tests: forms are made and clicked on it, as a user would, while
''' the test thread waits for what they show.
''' </summary>
Public Module Ui
    Private ReadOnly Pump As Control = StartThread()

    ''' <summary>
    ''' Starts the UI thread. Now and then, at the first test of a run, the thread ended before its
    ''' control was made, and the test waited for it forever; so the thread reports how its start
    ''' ended, and a start that failed fails the tests with its error.
    ''' </summary>
    Private Function StartThread() As Control
        Dim ctl As Control = Nothing
        Dim failure As Exception = Nothing
        Dim ready As New ManualResetEvent(False)
        Dim t As New Thread(Sub()
                                Try
                                    ctl = New Control()
                                    ctl.CreateControl()
                                Catch ex As Exception
                                    failure = ex
                                Finally
                                    ready.Set()
                                End Try
                                If failure Is Nothing Then Application.Run()
                            End Sub) With {.IsBackground = True}
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        If ready.WaitOne(10000) AndAlso failure Is Nothing AndAlso ctl IsNot Nothing Then Return ctl
        Throw New InvalidOperationException("the UI thread did not start", failure)
    End Function

    Public Function Run(Of T)(f As Func(Of T)) As T
        Return CType(Pump.Invoke(f), T)
    End Function

    Public Sub Run(a As Action)
        Pump.Invoke(a)
    End Sub

    ''' <summary>Clicks without waiting for the click to end, for clicks that open a modal dialog.</summary>
    Public Sub ClickLater(form As Form, name As String)
        Pump.BeginInvoke(New Action(Sub() Find(Of Button)(form, name).PerformClick()))
    End Sub

    Public Sub Click(form As Form, name As String)
        Run(Sub() Find(Of Button)(form, name).PerformClick())
    End Sub

    Public Function Find(Of T As Control)(form As Form, name As String) As T
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    Public Function Text(form As Form, name As String) As String
        Return Run(Function() Find(Of Control)(form, name).Text)
    End Function

    Public Function WaitFor(condition As Func(Of Boolean), Optional timeoutMs As Integer = 8000) As Boolean
        Dim until As Date = Date.Now.AddMilliseconds(timeoutMs)
        Do
            If Run(condition) Then Return True
            Thread.Sleep(50)
        Loop While Date.Now < until
        Return False
    End Function

    Public Function OpenForm(Of T As Form)() As T
        Dim found As T = Nothing
        WaitFor(Function()
                    found = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible)
                    Return found IsNot Nothing
                End Function)
        Return found
    End Function

    ''' <summary>
    ''' Starts the program's main form; its connect dialog opens over it. What an earlier test left
    ''' open goes first: a main form would answer the reader too, and the dialog can't be shown
    ''' again until its ShowDialog has returned.
    ''' </summary>
    Public Function ShowMain() As FormMain
        For Each dialog As FormConnect In Run(Function() Application.OpenForms.OfType(Of FormConnect)().ToArray())
            Run(Sub() If dialog.Visible Then dialog.Close())
            ModalEnded(dialog)
        Next
        For Each f As FormMain In Run(Function() Application.OpenForms.OfType(Of FormMain)().ToArray())
            Close(f)
        Next
        Dim main As FormMain = Run(Function()
                                       Dim f As New FormMain()
                                       f.Show()
                                       Return f
                                   End Function)
        Return main
    End Function

    ''' <summary>
    ''' Chooses the NET Interface in the open connect dialog, gives the search the time a user
    ''' would to list the reader's modules, then fills in host and port and clicks OK.
    ''' </summary>
    Public Sub ConnectNet(host As String, port As Integer)
        Dim dialog As FormConnect = OpenForm(Of FormConnect)()
        Run(Sub() Find(Of ComboBox)(dialog, "CmbCommChoice").SelectedIndex = 1)
        WaitFor(Function() Find(Of ComboBox)(dialog, "CmbRemoteIP").Items.Count > 0, 2000)
        Thread.Sleep(300)
        Run(Sub()
                Find(Of ComboBox)(dialog, "CmbRemoteIP").Text = host
                Find(Of TextBox)(dialog, "TxtRemotePort").Text = port.ToString()
            End Sub)
        Click(dialog, "BtnOK")
    End Sub

    ''' <summary>
    ''' Waits until a closed dialog's ShowDialog has returned. Under Mono it may return a little
    ''' after the dialog was closed from the test's thread, and showing the dialog again before
    ''' that fails with "The form is already displayed as a modal dialog".
    ''' </summary>
    Public Sub ModalEnded(dialog As Form)
        Assert.True(WaitFor(Function() Not dialog.Modal), "the dialog is still modal")
    End Sub

    Public Function Log(main As FormMain) As String
        Return Text(main, "RtxtRes")
    End Function

    ''' <summary>Disconnects if connected and closes the main form.</summary>
    Public Sub Close(main As FormMain)
        Run(Sub()
                ADComm.DisConnectSio()
                main.Close()
            End Sub)
    End Sub
End Module
