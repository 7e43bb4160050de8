Imports System.Reflection

''' <summary>
''' Every test opens a Session, which starts a StandIn with its args, shows the main form and
''' connects over the network. Dispose disconnects, closes the form and stops the process, so each
''' test starts from a fresh connection.
''' </summary>
Public Class ReaderCommandTests
    Private Const Tag1 As String = "E20000000000000000000001"
    Private Const Tag2 As String = "E20000000000000000000002"
    Private Const TwoTags As String = "--tag " & Tag1 & " --tag " & Tag2

    ''' <summary>
    ''' Reads each item through GetItemText, on the UI thread, so the strings are those the list box
    ''' shows.
    ''' </summary>
    Private Shared Function Listed(main As FormMain) As String()
        Return Run(Function()
                       Dim list As ListBox = Find(Of ListBox)(main, "LbxEpcList")
                       Return list.Items.Cast(Of Object)().Select(Function(i) list.GetItemText(i)).ToArray()
                   End Function)
    End Function

    ''' <summary>
    ''' The title label holds both counts, as in "Inventory / All [2 / 2]".
    ''' </summary>
    Private Shared Function Counts(main As FormMain) As String
        Return Text(main, "LblEpcListTitle")
    End Function

    ''' <summary>Runs an inventory to its end frame, then checks the counts.</summary>
    Private Shared Sub Inventory(main As FormMain, expected As String)
        Const EndFrame As String = "Rx> 7C010020000063"
        ' Split yields one more piece than there are matches, so the result rises by one with each
        ' logged end frame; a log with two end frames splits into three pieces.
        Dim ends = Function() Ui.Log(main).Split({EndFrame}, StringSplitOptions.None).Length
        Dim before As Integer = ends()
        Click(main, "BtnInventory")
        ' Waiting for a new end frame puts the count check after the round has finished, even if
        ' the title already matched from an earlier round.
        Assert.True(WaitFor(Function() ends() > before))
        Assert.Equal(expected, Counts(main))
    End Sub

    <Fact>
    Public Sub InventoryListsEachTagOnceAndClearEmptiesIt()
        Using s As New Session(TwoTags)
            Inventory(s.Main, "Inventory / All [2 / 2]")
            Assert.Equal({Tag1, Tag2}, Listed(s.Main))
            ' The counts are read at once, with no WaitFor, so the clear must take effect inside
            ' the click.
            Click(s.Main, "BtnEpcListClear")
            Assert.Equal("Inventory / All [0 / 0]", Counts(s.Main))
            Assert.Empty(Listed(s.Main))
        End Using
    End Sub

    <Fact>
    Public Sub WorkModeSwitchSwapsThePanels()
        Using s As New Session(TwoTags)
            ' Joins the button text and both panel states into one string, read in a single Run,
            ' so a failure message shows all three.
            Dim state = Function() Run(Function() Find(Of Button)(s.Main, "BtnChangeWorkMode").Text & "|" &
                                           Find(Of Panel)(s.Main, "PnlCommandRead").Enabled & "|" & Find(Of Panel)(s.Main, "PnlAutoRead").Enabled)
            Assert.Equal("Switch to Active|True|False", state())
            Click(s.Main, "BtnChangeWorkMode")
            Assert.True(WaitFor(Function() state() = "Switch to Command|False|True"), state())
            Click(s.Main, "BtnGetBaseParam")
            Click(s.Main, "BtnChangeWorkMode")
            Assert.True(WaitFor(Function() state() = "Switch to Active|True|False"), state())
        End Using
    End Sub

    <Fact>
    Public Sub ActiveModeReportsTagsUntilPaused()
        Using s As New Session(TwoTags)
            Click(s.Main, "BtnChangeWorkMode")
            ' Only the first number is fixed; the second is left open because it keeps rising
            ' while reports come in.
            Assert.True(WaitFor(Function() Counts(s.Main).StartsWith("Inventory / All [2 / ")))
            Click(s.Main, "BtnPauseAuto")
            ' The 700 ms lets reports already under way arrive before the snapshot; the next 1000
            ' ms must then leave the counts unchanged.
            Threading.Thread.Sleep(700)
            Dim paused As String = Counts(s.Main)
            Threading.Thread.Sleep(1000)
            Assert.Equal(paused, Counts(s.Main))
            Click(s.Main, "BtnContinueAuto")
            ' Any change after Continue shows that reports have resumed.
            Assert.True(WaitFor(Function() Counts(s.Main) <> paused))
        End Using
    End Sub

    <Fact>
    Public Sub SelectLocksTheTagUntilUnselect()
        Using s As New Session(TwoTags)
            Inventory(s.Main, "Inventory / All [2 / 2]")
            Dim box As TextBox = Find(Of TextBox)(s.Main, "TxtSelectTag")
            ' Joins the box's ReadOnly state and the Select and Unselect enabled states, in the
            ' order of the expected strings, such as True|False|True.
            Dim buttons = Function() Run(Function() box.ReadOnly & "|" & Find(Of Button)(s.Main, "BtnSelectTag").Enabled & "|" & Find(Of Button)(s.Main, "BtnUnselectTag").Enabled)
            Run(Sub() Find(Of ListBox)(s.Main, "LbxEpcList").SelectedIndex = 0)
            Assert.Equal(Tag1, Run(Function() box.Text))
            Click(s.Main, "BtnSelectTag")
            Assert.True(WaitFor(Function() buttons() = "True|False|True"), buttons())
            Run(Sub() Find(Of ListBox)(s.Main, "LbxEpcList").SelectedIndex = 1)
            ' While a tag is selected the box is read-only and keeps Tag1, even though row 1 is
            ' now chosen.
            Assert.Equal(Tag1, Run(Function() box.Text))
            ' Only the selected tag answers now.
            Inventory(s.Main, "Inventory / All [1 / 1]")
            Click(s.Main, "BtnUnselectTag")
            Assert.True(WaitFor(Function() buttons() = "False|True|False"), buttons())
            ' After Unselect both tags are counted again.
            Inventory(s.Main, "Inventory / All [2 / 2]")
        End Using
    End Sub

    <Fact>
    Public Sub ReadShowsTheWordsRead()
        Using s As New Session(TwoTags)
            Click(s.Main, "BtnRead")
            Assert.True(WaitFor(Function() Text(s.Main, "TxtDataHex") = Tag1), Text(s.Main, "TxtDataHex"))
        End Using
    End Sub

    <Fact>
    Public Sub ReadWithAWrongAccessPasswordFails()
        Using s As New Session("--tag " & Tag1 & "::00112233:11223344")
            Run(Sub() Find(Of TextBox)(s.Main, "TxtAccessPwd").Text = "00000000")
            Click(s.Main, "BtnRead")
            ' The failure shows only in the logged reply, and TxtDataHex must then still be empty.
            Assert.True(WaitFor(Function() Ui.Log(s.Main).Contains("Rx> 7C01002101")), Ui.Log(s.Main))
            Assert.Equal("", Text(s.Main, "TxtDataHex"))
        End Using
    End Sub

    <Fact>
    Public Sub WriteProcessGivesTheNewEpc()
        Const NewEpc As String = "AAAA0000000000000000BBBB"
        Using s As New Session(TwoTags)
            Inventory(s.Main, "Inventory / All [2 / 2]")
            Run(Sub() Find(Of ListBox)(s.Main, "LbxEpcList").SelectedIndex = 0)
            Click(s.Main, "BtnSelectTag")
            Assert.True(WaitFor(Function() Find(Of Button)(s.Main, "BtnUnselectTag").Enabled))
            Run(Sub() Find(Of TextBox)(s.Main, "TxtDataHex").Text = NewEpc)
            ' Click returns when each handler returns; the write's reply is never awaited, so the
            ' later inventory is what proves the new EPC.
            Click(s.Main, "BtnWrite")
            Click(s.Main, "BtnUnselectTag")
            Assert.True(WaitFor(Function() Find(Of Button)(s.Main, "BtnSelectTag").Enabled))
            Inventory(s.Main, "Inventory / All [2 / 2]")
            ' The rewritten tag keeps its first place in the list, ahead of Tag2.
            Assert.Equal({NewEpc, Tag2}, Listed(s.Main))
        End Using
    End Sub

    <Fact>
    Public Sub GetTxPowerShowsThePowerSet()
        Using s As New Session(TwoTags)
            ' The power is set directly through ADComm on the UI thread, then read back through
            ' the button.
            Run(Sub() ADComm.SetPower(17))
            ' The handler shows a modal message box that blocks until closed, so ClickLater posts
            ' the click and returns; Click would wait forever.
            ClickLater(s.Main, "BtnGetTxPwer")
            ' Mono's message box is a form that keeps its text in msgbox_text.
            Dim box As Form = Nothing
            Assert.True(WaitFor(Function()
                                    ' Polls the open forms for the box by its type name until it
                                    ' appears.
                                    box = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm")
                                    Return box IsNot Nothing
                                End Function))
            ' The private instance field is read by reflection on the UI thread, and the box is
            ' closed before the assertion so a failure doesn't leave it open.
            Dim message = Run(Function() box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
            Run(Sub() box.Close())
            Assert.Equal("TxPower : 17", message)
        End Using
    End Sub
End Class
