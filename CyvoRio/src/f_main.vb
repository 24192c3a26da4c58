Namespace CyvoRio
Public Class f_main

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Sub mainSetup()

        ' The window title comes from errorcode(0), which is also used as the About caption and
        ' appended to feedback messages.
        Me.Text = errorcode(0)
        dtp_schedule.Value = Date.Now

        ' The grid fills the form below a fixed 115-pixel band at the top, so its height shrinks
        ' by the same 115 pixels.
        DataGrid1.Top = 115
        DataGrid1.Left = 0
        DataGrid1.Height = Me.Height - 115
        DataGrid1.Width = Me.Width

        ' Binding to the shared myDataSet means rows added or deleted by Xml.Add and Xml.Delete
        ' show up in the grid.
        DataGrid1.DataSource = myDataSet.Tables("Schedule")


    End Sub

    Private Sub DataGrid1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGrid1.MouseUp
        Dim myHitTestInfo As DataGrid.HitTestInfo = DataGrid1.HitTest(e.X, e.Y)

        ' Only a click on a cell loads the row; header or blank-area clicks leave the fields
        ' alone. Columns 1 to 4 hold the date, mobile, message and recurrence, while column 0
        ' holds the ID that Delete uses.
        If myHitTestInfo.Type = DataGrid.HitTestType.Cell Then
            Me.dtp_schedule.Value = CDate(DataGrid1(DataGrid1.CurrentRowIndex, 1))
            Me.txtbox_mobile.Text = CStr(DataGrid1(DataGrid1.CurrentRowIndex, 2))
            Me.txtbox_message.Text = CStr(DataGrid1(DataGrid1.CurrentRowIndex, 3))
            Me.cmb_recurr.Text = CStr(DataGrid1(DataGrid1.CurrentRowIndex, 4))
        End If
    End Sub

    Private Sub menu_delete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_delete.Click

        ' With an empty table there is no current row to read an ID from, so a warning is shown
        ' instead.
        If myDataSet.Tables("Schedule").Rows.Count > 0 Then
            Xml.Delete(CStr(DataGrid1(DataGrid1.CurrentRowIndex, 0)), myDataSet)
            Me.resetData()
        Else
            MessageBox.Show(errorcode(1), "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        End If
    End Sub

    Private Sub menu_clear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_clear.Click
        Me.resetData()
    End Sub

    Private Sub menu_edit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_edit.Click
        If myDataSet.Tables("Schedule").Rows.Count > 0 Then
            ' Like the Add button, the edit builds a new entry with a fresh ID and then deletes
            ' the selected one.
            Dim textid As String = Guid.NewGuid().ToString()
            ' The new entry is written first, then the old one is removed by its column 0 ID,
            ' which differs from the fresh ID.
            Xml.Add(textid, Me.dtp_schedule.Value.ToString, Replace(Me.txtbox_mobile.Text, "+", ""), Me.txtbox_message.Text, Me.cmb_recurr.Text, myDataSet)
            Xml.Delete(CStr(DataGrid1(DataGrid1.CurrentRowIndex, 0)), myDataSet)
        End If
    End Sub

    Private Sub menu_send_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_send.Click
        ' A message is sent only when both the number and the text are non-empty.
        If Me.txtbox_mobile.Text <> "" And Me.txtbox_message.Text <> "" Then
            SMS.SendMessage(Me.txtbox_mobile.Text, Me.txtbox_message.Text)
        End If
    End Sub

    Private Sub menu_minimise_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_minimise.Click
        ' Hiding the form keeps the application running; clicking the notify icon shows it again.
        Me.Visible = False
    End Sub

    Private Sub menu_exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_exit.Click
        ' The Closing handler cancels while thread_kill is False, so the flag must be set before
        ' exiting.
        thread_kill = True
        Me.nfi.Dispose()
        Application.Exit()
    End Sub

    Private Sub menu_about_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu_about.Click
        ' Button2 makes No the default, so feedback is only requested on an explicit Yes.
        Select Case MessageBox.Show(errorcode(79), "About " & errorcode(0), MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2)
            Case Windows.Forms.DialogResult.Yes
                Dim feedback As String = InputBox("Type in your message", "Feedback")
                If feedback <> "" Then SMS.SendMessage("55500000", feedback + errorcode(0))
        End Select
    End Sub

    Private Sub btn_addSms_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_addSms.Click
        If Me.txtbox_mobile.Text <> "" And Me.txtbox_message.Text <> "" Then
            ' Each entry gets an ID of its own, even when two are added in the same second.
            Dim textid As String = Guid.NewGuid().ToString()
            ' Any "+" is removed from the number, so "+441234" is stored as "441234".
            Xml.Add(textid, Me.dtp_schedule.Value.ToString, Replace(Me.txtbox_mobile.Text, "+", ""), Me.txtbox_message.Text, Me.cmb_recurr.Text, myDataSet)
            Me.resetData()
        Else
            MessageBox.Show(errorcode(2), "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        End If
    End Sub

    Private Sub nfi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nfi.Click
        Me.resetData()
        Me.Visible = True
        ' After being hidden, the form is brought back to the front rather than left behind other
        ' windows.
        SetForegroundWindow()
    End Sub

    Private Sub f_main_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Closing is refused unless exit was chosen from the menu, and the form is hidden either
        ' way, so the close box acts like minimise.
        e.Cancel = Not thread_kill
        Me.Visible = False
    End Sub

    Private Sub resetData()
        dtp_schedule.Value = Date.Now
        Me.txtbox_mobile.Text = ""
        Me.txtbox_message.Text = ""
        Me.cmb_recurr.Text = ""
    End Sub

    Public Sub SetForegroundWindow()
        ' get our window handle
        Me.Capture = True
        ' While the form holds mouse capture, GetCapture returns its window handle; capture is
        ' released straight afterwards.
        Dim w As System.IntPtr = OpenNETCF.Win32.Win32Window.GetCapture()
        Me.Capture = False

        ' set our window as the foreground window
        OpenNETCF.Win32.Win32Window.SetForegroundWindow(w)

    End Sub

    Private Sub txtbox_message_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtbox_message.TextChanged
        ' This only shows the count against 160 and does not limit input: 42 characters show as
        ' "42/160".
        Me.lbl_charlen.Text = CStr(Me.txtbox_message.Text.Length) + "/160"
    End Sub
End Class
End Namespace
