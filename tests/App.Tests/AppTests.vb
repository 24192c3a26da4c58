Imports System.Reflection
Imports System.Threading

''' <summary>
''' The VB program's jobs, done on its window as a user would.
''' </summary>
Public Class AppTests

    ''' <summary>
    ''' Sets the four inputs without clicking anything; callers run it inside Ui, since the controls
    ''' belong to the window's thread.
    ''' </summary>
    Private Shared Sub Fill(ByVal mobile As String, ByVal message As String, ByVal due As Date, ByVal recurr As String)
        startForm.txtbox_mobile.Text = mobile
        startForm.txtbox_message.Text = message
        startForm.dtp_schedule.Value = due
        startForm.cmb_recurr.Text = recurr
    End Sub

    ''' <summary>
    ''' Fills and clicks within one Ui call, so the row is in the table before Add returns; an empty
    ''' recurr makes a schedule that the scheduler test expects to be removed once sent.
    ''' </summary>
    Private Shared Sub Add(ByVal mobile As String, ByVal message As String, ByVal due As Date, Optional ByVal recurr As String = "")
        Ui(Sub()
               Fill(mobile, message, due, recurr)
               startForm.btn_addSms.PerformClick()
           End Sub)
    End Sub

    ''' <summary>
    ''' A tap on the grid's row, as the mouse gives it.
    ''' </summary>
    Private Shared Sub Tap(ByVal row As Integer)
        ' The point two pixels inside the cell's top-left corner is used, so the hit lands inside
        ' the cell rather than on its border.
        Dim cell = startForm.DataGrid1.GetCellBounds(row, 2)
        Dim e As New MouseEventArgs(MouseButtons.Left, 1, cell.X + 2, cell.Y + 2, 0)
        ' Both handlers are protected members of Control, so reflection reaches them; down then up
        ' gives the grid a whole press and release.
        For Each name In {"OnMouseDown", "OnMouseUp"}
            GetType(Control).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(startForm.DataGrid1, {e})
        Next
    End Sub

    <Fact>
    Public Sub Start()
        Ui(Sub()
               Assert.Equal("CyvoRio v0.5BETA", startForm.Text)
               Assert.Same(myDataSet.Tables("Schedule"), startForm.DataGrid1.DataSource)
           End Sub)
        ' The file is read on the test thread after Ui has started the program, which must by then
        ' have written the Schedules root.
        Assert.Contains("<Schedules", File.ReadAllText(MyXMLPath))
    End Sub

    <Fact>
    Public Sub AddStoresTheScheduleWithoutPlus()
        ' Dropping the time makes the stored Date compare exactly, and three days ahead keeps the
        ' row from falling due during the run.
        Dim due = Now.AddDays(3).Date
        Add("+4475", "add me", due, "m")
        Dim added = Row("add me")
        ' The leading plus is expected to be dropped, so "+4475" is stored as "4475".
        Assert.Equal({"4475", "m"}, {added("Mobile"), added("Recurr")})
        Assert.Equal(due, added("Date"))
        Assert.Contains("<Message>add me</Message>", File.ReadAllText(MyXMLPath))
        Ui(Sub() Assert.Equal("", startForm.txtbox_message.Text))

        ' The row count is taken before the attempt with an empty mobile, so an unchanged count
        ' proves that nothing was added.
        Dim count = 0
        Ui(Sub() count = myDataSet.Tables("Schedule").Rows.Count)
        Ui(Sub()
               Fill("", "no mobile", due, "")
               ' Answer is armed before the click, because the click opens a modal box that would
               ' block Invoke until something closes it.
               Answer(DialogResult.OK)
               startForm.btn_addSms.PerformClick()
           End Sub)
        Assert.Equal("Please enter data", Shown.Last())
        Ui(Sub() Assert.Equal(count, myDataSet.Tables("Schedule").Rows.Count))
    End Sub

    <Fact>
    Public Sub TapFillsTheInputs()
        Add("111", "first tap", Now.AddDays(5).Date, "y")
        Add("222", "second tap", Now.AddDays(6).Date, "d")
        Ui(Sub()
               ' Rows are found by message, because the table is shared and its indexes depend on
               ' what earlier tests left in it.
               Tap(myDataSet.Tables("Schedule").Rows.IndexOf(Row("second tap")))
               Assert.Equal({"222", "second tap", "d"}, {startForm.txtbox_mobile.Text, startForm.txtbox_message.Text, startForm.cmb_recurr.Text})
               Assert.Equal(Now.AddDays(6).Date, startForm.dtp_schedule.Value)
           End Sub)
    End Sub

    <Fact>
    Public Sub EditDeleteAndClear()
        Add("333", "to edit", Now.AddDays(7).Date)
        Add("444", "to delete", Now.AddDays(8).Date)
        Ui(Sub()
               Tap(myDataSet.Tables("Schedule").Rows.IndexOf(Row("to edit")))
               startForm.txtbox_message.Text = "edited"
               startForm.menu_edit.PerformClick()
           End Sub)
        ' Editing replaces the tapped row: the old message is gone and its mobile is kept.
        Assert.Null(Row("to edit"))
        Assert.Equal("333", Row("edited")("Mobile"))

        Ui(Sub()
               Tap(myDataSet.Tables("Schedule").Rows.IndexOf(Row("to delete")))
               startForm.menu_delete.PerformClick()
               Assert.Equal("", startForm.txtbox_mobile.Text)
           End Sub)
        Assert.Null(Row("to delete"))
        Assert.DoesNotContain("to delete", File.ReadAllText(MyXMLPath))

        Ui(Sub()
               ' The date carries a time of day; after clearing, the picker is expected within
               ' five seconds of now.
               Fill("555", "clear me", Now.AddDays(9), "y")
               startForm.menu_clear.PerformClick()
               Assert.Equal({"", "", ""}, {startForm.txtbox_mobile.Text, startForm.txtbox_message.Text, startForm.cmb_recurr.Text})
               Assert.InRange(startForm.dtp_schedule.Value, Now.AddSeconds(-5), Now)
           End Sub)
    End Sub

    <Fact>
    Public Sub DeleteWithNoRowsAsksForARow()
        ' A copy is kept so that the shared table can be restored even if the assertion fails.
        Dim kept As DataTable = Nothing
        Try
            Ui(Sub()
                   kept = myDataSet.Tables("Schedule").Copy()
                   myDataSet.Tables("Schedule").Clear()
                   Answer(DialogResult.OK)
                   startForm.menu_delete.PerformClick()
               End Sub)
            Assert.Equal("Please select a row to delete", Shown.Last())
        Finally
            Ui(Sub() myDataSet.Tables("Schedule").Merge(kept))
        End Try
    End Sub

    <Fact>
    Public Sub SendAndLength()
        Ui(Sub()
               Fill("5550001", "right now", Now, "")
               ' "right now" is 9 characters, shown against the limit of 160.
               Assert.Equal("9/160", startForm.lbl_charlen.Text)
               startForm.menu_send.PerformClick()
           End Sub)
        ' Each sent message is logged as a tab-separated line, and the newest is last.
        Assert.Equal("SMS" & vbTab & "5550001" & vbTab & "right now", LogLines().Last())

        ' The stand-in refuses to send when it cannot write its log.
        Environment.SetEnvironmentVariable("DEVICE_LOG", Folder)
        Try
            Ui(Sub()
                   Answer(DialogResult.OK)
                   startForm.menu_send.PerformClick()
               End Sub)
            ' The send error reaches the user only through a message box, whose text Answer
            ' recorded.
            Assert.Equal("Could not send SMS.", Shown.Last())
        Finally
            Environment.SetEnvironmentVariable("DEVICE_LOG", DeviceLog)
        End Try
    End Sub

    <Fact>
    Public Sub SchedulerSendsDueSchedulesAndRepeats()
        Dim due = Now.AddSeconds(7)
        ' Whole seconds only: for example, 12:00:03.456 becomes 12:00:03.000, so the dates read
        ' back equal due.AddYears(1) and the others exactly; seven seconds leaves time for the
        ' five adds.
        due = due.AddTicks(-(due.Ticks Mod TimeSpan.TicksPerSecond))
        For Each recurr In {"", "y", "m", "d"}
            Add("7770", "due " & recurr, due, recurr)
        Next
        Add("7771", "not yet", Now.AddDays(2))
        ' Sleeps until 1.5 seconds past due, so the scheduler has had its chance to send.
        Thread.Sleep(due - Now + TimeSpan.FromSeconds(1.5))

        ' Only lines for 7770 count, and they are sorted because the send order is not fixed; "due
        ' " sorts first as a prefix of the others.
        Dim sent = LogLines().Where(Function(l) l.StartsWith("SMS" & vbTab & "7770" & vbTab)).ToList()
        Assert.Equal({"due ", "due d", "due m", "due y"}, sent.Select(Function(l) l.Split(vbTab(0))(2)).OrderBy(Function(m) m))
        Assert.Null(Row("due "))
        ' "due <" matches only the stored "due " message followed by its closing tag.
        Assert.DoesNotContain("due <", File.ReadAllText(MyXMLPath))
        ' Each recurring row moves on by its period: y a year, m a month, d a day.
        Assert.Equal(due.AddYears(1), Row("due y")("Date"))
        Assert.Equal(due.AddMonths(1), Row("due m")("Date"))
        Assert.Equal(due.AddDays(1), Row("due d")("Date"))
        Assert.NotNull(Row("not yet"))
        Ui(Sub() Assert.StartsWith("SMS Sent: ", startForm.menu_time.Text))

        Ui(Sub()
               ' Of several rows sharing one mobile, only the tapped row is deleted.
               Tap(myDataSet.Tables("Schedule").Rows.IndexOf(Row("due y")))
               startForm.menu_delete.PerformClick()
           End Sub)
        Assert.Null(Row("due y"))
        Assert.NotNull(Row("due m"))
        Assert.NotNull(Row("due d"))
    End Sub

    <Fact>
    Public Sub TrayHidesAndTheIconBringsBack()
        Ui(Sub()
               startForm.menu_minimise.PerformClick()
               Assert.False(startForm.Visible)
               startForm.Visible = True
               startForm.Close()
               ' Close on a visible form is expected to hide it and not close it.
               Assert.False(startForm.Visible)
               Dim icon = startForm.nfi.GetType().GetField("icon", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(startForm.nfi)
               ' The private icon field is read from nfi, and its protected OnClick is raised, as
               ' a click on the tray icon would.
               icon.GetType().GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(icon, {EventArgs.Empty})
               Assert.True(startForm.Visible)
           End Sub)
    End Sub

    <Fact>
    Public Sub AboutSendsFeedback()
        Ui(Sub()
               Answer(DialogResult.Yes)
               ' Two dialogs open one after the other: the Yes answer is armed now, and after 300
               ' ms the timer arms the second Answer with the typed text.
               Dim typeIt As New System.Windows.Forms.Timer With {.Interval = 300}
               AddHandler typeIt.Tick, Sub()
                                           typeIt.Dispose()
                                           Answer(DialogResult.OK, "hi there ")
                                       End Sub
               typeIt.Start()
               startForm.menu_about.PerformClick()
           End Sub)
        ' Second to last, because the first dialog's message was recorded before the text
        ' dialog's.
        Assert.StartsWith("Coded by", Shown(Shown.Count - 2))
        ' The feedback goes out as an SMS: the typed text followed by the window title.
        Assert.Equal("SMS" & vbTab & "55500000" & vbTab & "hi there CyvoRio v0.5BETA", LogLines().Last())
    End Sub

    <Fact>
    Public Sub XmlAddAndDeleteRewriteTheFile()
        Dim kept As String = Nothing
        Ui(Sub() kept = MyXMLPath)
        ' Points the XML path at a separate file, so the program's own schedules stay untouched
        ' until the Finally restores it.
        MyXMLPath = Path.Combine(Folder, "rules.xml")
        Try
            Xml.Generate()
            Dim ds = LoadDS()
            Xml.Add("it's", New Date(2030, 1, 2, 3, 4, 5).ToString, "1", "one", "", ds)
            Xml.Add("it's", New Date(2030, 1, 2).ToString, "2", "two", "", ds)
            Xml.Add("3", New Date(2030, 1, 3).ToString, "3", "three", "y", ds)
            ' Two rows share the first argument "it's", with its quote character, yet only "one"
            ' is expected to be removed.
            Xml.Delete("it's", ds)

            Dim loaded = LoadDS().Tables("Schedule").Rows.Cast(Of DataRow)
            Assert.Equal({"two", "three"}, loaded.Select(Function(r) CStr(r("Message"))))
            ' The stored date of "two" reads back as a Date at midnight.
            Assert.Equal(New Date(2030, 1, 2), loaded.First()("Date"))
        Finally
            MyXMLPath = kept
        End Try
    End Sub

    <Fact>
    Public Sub [Exit]()
        ' BeginInvoke avoids waiting on the closing window; the private scheduler thread must then
        ' end within five seconds, with thread_kill set.
        startForm.BeginInvoke(New MethodInvoker(AddressOf startForm.menu_exit.PerformClick))
        Dim scheduler = CType(GetType(c_Thread).GetField("thread_checkds", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(startThread), Thread)
        Assert.True(scheduler.Join(5000))
        Assert.True(thread_kill)
    End Sub

End Class
