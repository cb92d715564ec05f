''' <summary>
''' The program DF870通信ソフト as a user runs it: Form1 created and loaded, under Xvfb, with the DF870
''' stand-in on a pty and SerialPump raising the port's DataReceived.
''' </summary>
Public Class ProgramTests
    Private Shared ReadOnly Folder As String = Path.GetDirectoryName(GetType(DF870通信ソフト.Form1).Assembly.Location)
    Private Shared ReadOnly Settings As String = Path.Combine(Folder, "設定書き込みファイル.csv")

    ''' <summary>
    ''' Searches child controls recursively by name and takes the first match. A missing name throws
    ''' IndexOutOfRangeException and a control of another type throws InvalidCastException, so
    ''' either one fails the test.
    ''' </summary>
    Private Shared Function Find(Of T As Control)(form As Form, name As String) As T
        Return DirectCast(form.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>
    ''' The steps run in order: show the form, register it with SerialPump, select the link's port,
    ''' then click the connect button. The button is returned so callers can check its caption or
    ''' click it again to disconnect.
    ''' </summary>
    Private Shared Function Connect(form As Form, link As Link) As Button
        form.Show()
        SerialPump.SerialPump.Watch(form)
        Dim ports = Find(Of ComboBox)(form, "cmbPortName")
        ports.SelectedItem = link.Device.PortName
        Dim button = Find(Of Button)(form, "ConnectButton")
        button.PerformClick()
        Return button
    End Function

    ''' <summary>Runs action, pressing OK on the message box that the program shows meanwhile; returns its text.</summary>
    Private Shared Function MessageOf(action As Action) As String
        ' text stays Nothing until a box has been read, and the wait below ends on that change.
        Dim text As String = Nothing
        ' A Windows Forms timer ticks through the thread's message loop, so it still fires while a
        ' modal message box runs its own loop inside action.
        Dim closer As New Windows.Forms.Timer With {.Interval = 50}
        AddHandler closer.Tick,
            Sub()
                ' Boxes are matched by type name and read through the private fields msgbox_text
                ' and buttons, and the first button is taken as OK. ToList copies the forms first,
                ' so closing a box does not change the collection being walked.
                For Each box In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                    Dim flags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
                    text = CStr(box.GetType().GetField("msgbox_text", flags).GetValue(box))
                    Dim ok = DirectCast(box.GetType().GetField("buttons", flags).GetValue(box), Button())(0)
                    ' BeginInvoke queues the click to run after this tick handler returns, instead
                    ' of closing the box from inside the handler.
                    box.BeginInvoke(New MethodInvoker(AddressOf ok.PerformClick))
                Next
            End Sub
        closer.Start()
        action()
        ' If no box appears within 15, text is still Nothing and the caller gets Nothing back.
        Link.WaitFor(Function() text IsNot Nothing, 15)
        closer.Dispose()
        Return text
    End Function

    ''' <summary>A new first line in the settings file, later than the one the program saw.</summary>
    Private Shared Sub WriteSettings(line As String)
        ' Replaces the whole file with a single CRLF-ended line.
        File.WriteAllText(Settings, line & vbCrLf)
        ' Pushing the time five seconds ahead keeps it different from the earlier write even when
        ' both writes land in the same second.
        File.SetLastWriteTime(Settings, Now.AddSeconds(5))
    End Sub

    <Fact>
    Public Sub Start_OpensWithBaudListGridsAndSettingsFile()
        ' The file is deleted first, so the final assertion checks a file the program itself
        ' created.
        File.Delete(Settings)
        Using form As New DF870通信ソフト.Form1
            form.Show()
            Application.DoEvents()
            Dim baud = Find(Of ComboBox)(form, "cmbBuadRate")
            Assert.Equal(7, baud.Items.Count)
            Assert.Equal("2400bps", baud.Items(0).ToString())
            Assert.Equal("115200bps", baud.Items(6).ToString())
            Assert.Equal("9600bps", baud.Text)
            Dim personal = Find(Of DataGridView)(form, "FG_Personal")
            Dim data = Find(Of DataGridView)(form, "FG_Data")
            Assert.Equal(4, personal.Rows.Count)
            Assert.Equal(24, data.Rows.Count)
            Assert.Equal("身長", personal.Rows(0).Cells(0).Value)
            Assert.Equal("性別", personal.Rows(3).Cells(0).Value)
            Assert.Equal("体重", data.Rows(0).Cells(0).Value)
            Assert.Equal("水分量", data.Rows(23).Cells(0).Value)
        End Using
        ' This read runs after the Using block has disposed the form. Lowercase settings still
        ' names the Settings field because VB names are case-insensitive.
        Assert.Equal("設定書込ファイル", File.ReadAllText(settings).Trim())
    End Sub

    <Fact>
    Public Sub Measurement_ConnectSendPersonTakeResultClearDisconnect()
        Dim results = Path.Combine(Folder, "データ読み出しファイル.csv")
        ' The result file is deleted so that its appearance marks the program writing the result.
        File.Delete(results)
        Using link As New Link(11), form As New DF870通信ソフト.Form1
            Dim button = Connect(form, link)
            Assert.Contains(link.Device.PortName, Find(Of ComboBox)(form, "cmbPortName").Items.Cast(Of Object).Select(Function(x) x.ToString()))
            Assert.Equal("切断", button.Text)

            link.Device.Play()
            ' A condition that is never true makes WaitFor a plain pause of 1. The ZS check after
            ' it shows nothing is sent before the settings file changes.
            Link.WaitFor(Function() False, 1)
            Assert.Null(link.Received("ZS"))
            ' Fields are sex, age, height, weight, then two more, traced to the command as 0→SE0,
            ' 35→AG35, 170.5→HI170.5, 80→WA80, 1.0→CA1.00 and 12→CT12. The command is sent as ZS05
            ' followed by WA, HI, AG, SE, CA, CT.
            WriteSettings("0,35,170.5,80,1.0,12")
            Assert.True(Link.WaitFor(Function() File.Exists(results)))
            Assert.Equal("ZS05,WA80,HI170.5,AG35,SE0,CA1.00,CT12,", link.Received("ZS05"))

            Dim personal = Find(Of DataGridView)(form, "FG_Personal")
            Dim data = Find(Of DataGridView)(form, "FG_Data")
            ' The personal grid shows height, weight, age and sex in that order, and sex 0 shows
            ' as 女性.
            Assert.Equal({"170.5", "80", "35", "女性"}, Enumerable.Range(0, 4).Select(Function(i) personal.Rows(i).Cells(1).Value))
            Assert.Equal("62.40", data.Rows(0).Cells(1).Value)
            Assert.Equal("21.5", data.Rows(1).Cells(1).Value)
            Assert.Equal("普通体重", data.Rows(1).Cells(2).Value)
            Assert.Equal("非肥満", data.Rows(2).Cells(2).Value)
            Assert.Equal("80", data.Rows(7).Cells(1).Value)
            Assert.Equal("非肥満", data.Rows(7).Cells(2).Value)
            Assert.Equal("やや高い", data.Rows(13).Cells(2).Value)
            Assert.Equal("1433", data.Rows(20).Cells(1).Value)
            Dim line = File.ReadAllText(results)
            ' The CSV date is year/month/day with no leading zeros.
            Assert.StartsWith("""" & Today.Year & "/" & Today.Month & "/" & Today.Day & """,""", line)
            ' The CSV writes the first result as 62.4 while the grid shows 62.40.
            Assert.Contains(""",""0"",""35"",""170.5"",""80"",""62.4"",""21.5"",""22.5"",", line)

            ' Button1 empties the value and judgement columns of the data grid and the person's
            ' values.
            Find(Of Button)(form, "Button1").PerformClick()
            Assert.True(data.Rows.Cast(Of DataGridViewRow).All(Function(r) r.Cells(1).Value = "" AndAlso r.Cells(2).Value = ""))
            Assert.Equal("", personal.Rows(0).Cells(1).Value)

            ' A second click on the same button disconnects and restores the caption.
            button.PerformClick()
            Assert.Equal("接続", button.Text)
        End Using
    End Sub

    <Fact>
    Public Sub DeviceError22_WatchesTheSettingsFileAgain()
        Using link As New Link(11), form As New DF870通信ソフト.Form1
            Connect(form, link)
            ' Sends a B message with empty data, which the test name calls error 22. The next
            ' settings write must still produce a ZS05 command.
            link.Device.Send("B", "")
            Link.WaitFor(Function() False, 1)
            WriteSettings("1,40,165.0,85,0.5,3")
            Assert.True(Link.WaitFor(Function() link.Received("ZS05") IsNot Nothing))
            ' Traced from 1,40,165.0,85,0.5,3: SE1, AG40, HI165.0 kept as written, WA85, CA0.50
            ' and CT3.
            Assert.Equal("ZS05,WA85,HI165.0,AG40,SE1,CA0.50,CT3,", link.Received("ZS05"))
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub Close_SavesTheBaudChoice()
        Using link As New Link(11)
            ' Index 3 then index 2, so the second round must overwrite the first saved choice
            ' rather than find it left over. Each choice is made before connecting and checked on
            ' a fresh form.
            For Each choice In {3, 2}
                Using form As New DF870通信ソフト.Form1
                    form.Show()
                    Find(Of ComboBox)(form, "cmbBuadRate").SelectedIndex = choice
                    Connect(form, link)
                    form.Close()
                End Using
                Using form As New DF870通信ソフト.Form1
                    form.Show()
                    Assert.Equal(choice, Find(Of ComboBox)(form, "cmbBuadRate").SelectedIndex)
                    form.Close()
                End Using
            Next
        End Using
    End Sub

    <Fact>
    Public Sub Version_DoubleClickShowsIt()
        Using form As New DF870通信ソフト.Form1
            form.Show()
            ' OnMouseDoubleClick is protected, so it is invoked by reflection to raise the form's
            ' double-click without a mouse.
            Dim click = GetType(Control).GetMethod("OnMouseDoubleClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            Assert.Equal("バージョンは1.00です。", MessageOf(Sub() click.Invoke(form, {New MouseEventArgs(MouseButtons.Left, 2, 10, 10, 0)})))
        End Using
    End Sub

    <Fact>
    Public Sub MissingCommControlDll_IsReportedAndLoadingGoesOn()
        Dim here = Environment.CurrentDirectory
        ' With the working directory moved to the temp folder, showing the form must report the
        ' missing DLL yet still fill the grids. Finally restores the directory for the other
        ' tests.
        Environment.CurrentDirectory = Path.GetTempPath()
        Try
            Using form As New DF870通信ソフト.Form1
                Assert.Equal("DF870CommControl.dllが見つかりません", MessageOf(AddressOf form.Show))
                Assert.Equal(24, Find(Of DataGridView)(form, "FG_Data").Rows.Count)
            End Using
        Finally
            Environment.CurrentDirectory = here
        End Try
    End Sub

    <Fact>
    Public Sub Connect_NoPortOrARefusedPortLeavesTheButtonAtConnect()
        Using form As New DF870通信ソフト.Form1
            form.Show()
            Dim ports = Find(Of ComboBox)(form, "cmbPortName")
            Dim button = Find(Of Button)(form, "ConnectButton")
            ' With no ports listed, the click shows no message box and the caption stays 接続.
            ports.Items.Clear()
            button.PerformClick()
            Assert.Equal("接続", button.Text)
            ' This port name has no device behind it, so opening it fails with 通信エラー.
            ports.Items.Add("/dev/ttyUSB98")
            ports.SelectedItem = "/dev/ttyUSB98"
            Assert.Equal("通信エラー", MessageOf(AddressOf button.PerformClick))
            Assert.Equal("接続", button.Text)
        End Using
    End Sub

    <Fact>
    Public Sub CommunicationError_GivesTheMessageWithStateAndCode()
        Using link As New Link(11), form As New DF870通信ソフト.Form1
            Connect(form, link)
            link.Device.Play()
            Link.WaitFor(Function() False, 1)
            ' Muted after playing, the device no longer answers. The message must name
            ' WM_SEND_GUEST as the state and ERR_TIMEOUT as the code.
            link.Device.Mute = True
            Dim text = MessageOf(Sub() WriteSettings("0,35,170.5,80,1.0,12"))
            Assert.Contains("通信エラーが発生しました。", text)
            Assert.Contains("発生状態：" & DF870CommControl.DF870Comm.WM_SEND_GUEST & "　　エラーコード：" & DF870CommControl.DF870Comm.ERR_TIMEOUT, text)
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ResultFileThatCannotBeOpened_AsksToCloseItAndRetries()
        Dim results = Path.Combine(Folder, "データ読み出しファイル.csv")
        File.Delete(results)
        ' A directory at the result path makes writing the file fail, which triggers the close
        ' request. Deleting the directory lets the program's retry create the file.
        Directory.CreateDirectory(results)
        Try
            Using link As New Link(11), form As New DF870通信ソフト.Form1
                Connect(form, link)
                link.Device.Play()
                Link.WaitFor(Function() False, 1)
                Assert.StartsWith("データ読み出しファイル.csvを閉じて下さい。", MessageOf(Sub() WriteSettings("0,35,170.5,80,1.0,12")))
                Directory.Delete(results)
                Assert.True(Link.WaitFor(Function() File.Exists(results)))
                Assert.Contains(""",""0"",""35"",""170.5"",""80"",""62.4"",", File.ReadAllText(results))
                form.Close()
            End Using
        Finally
            ' Removes the directory if the test stopped before deleting it.
            If Directory.Exists(results) Then Directory.Delete(results)
        End Try
    End Sub
End Class
