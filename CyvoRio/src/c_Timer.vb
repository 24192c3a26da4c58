' Polls the shared schedule on the UI thread. A Windows Forms timer ticks every 100 ms, and once
' per new seconds value it checks each row. Each due row is sent, followed by its next occurrence
' if it recurs, then deleted, and the form's clock text is refreshed. mainSetup loads myDataSet
' before the timer starts, so no tick runs against an unloaded set.
Namespace CyvoRio
Public Class c_Timer
    Dim prevSecond As Integer = DateTime.Now.Second
    Dim timer_checkds As New System.Windows.Forms.Timer

    Public Sub New()
    End Sub

    Public Sub mainSetup()
        myDataSet = LoadDS()
        startTimer()
    End Sub

    Private Sub startTimer()
        timer_checkds.Interval = 100
        timer_checkds.Enabled = True

        AddHandler timer_checkds.Tick, AddressOf timerFunction
    End Sub

    Private Sub timerFunction(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Only the seconds field is compared, so the work runs at most once per second value
        ' despite ten ticks a second.
        If prevSecond <> DateTime.Now.Second Then
            prevSecond = DateTime.Now.Second

            checkDS()

            startForm.menu_time.Text = DateTime.Now.ToLongTimeString
        End If
    End Sub

    Private Sub checkDS()
        Dim intRows As Integer

        ' Walking backward keeps indexes valid. With rows 0 to 2 and row 2 due and monthly, Add
        ' appends a row at 3, and Delete removes row 2 so the new row drops to 2. The loop then
        ' continues at 1, leaving the new row for the next second.
        For intRows = myDataSet.Tables("Schedule").Rows.Count - 1 To 0 Step -1
            If DateTime.Compare(myDataSet.Tables("Schedule").Rows(intRows).Item("Date"), DateTime.Now) <= 0 Then

                Dim s_newid, s_id, s_message, s_recurr, s_mobile As String

                ' Ticks are held off while a due row is sent and replaced.
                timer_checkds.Enabled = False

                ' This becomes the new row's ID, one of its own even when several repeats fall due
                ' in the same pass.
                s_newid = Guid.NewGuid().ToString()
                s_id = myDataSet.Tables("Schedule").Rows(intRows).Item("ID")
                s_mobile = myDataSet.Tables("Schedule").Rows(intRows).Item("Mobile")
                s_message = myDataSet.Tables("Schedule").Rows(intRows).Item("Message")
                s_recurr = myDataSet.Tables("Schedule").Rows(intRows).Item("Recurr")

                SendMessage(s_mobile, s_message)

                Select Case s_recurr.ToLower
                    Case "y"
                        ' The next date counts from the row's own date, not from now. A monthly
                        ' row on 31 January moves to the last day of February, and a daily row
                        ' three days overdue produces rows that fall due again on later passes.
                        Add(s_newid, CType(myDataSet.Tables("Schedule").Rows(intRows).Item("Date"), DateTime).AddYears(1).ToString, s_mobile, s_message, s_recurr, myDataSet)
                    Case "m"
                        Add(s_newid, CType(myDataSet.Tables("Schedule").Rows(intRows).Item("Date"), DateTime).AddMonths(1).ToString, s_mobile, s_message, s_recurr, myDataSet)
                    Case "d"
                        Add(s_newid, CType(myDataSet.Tables("Schedule").Rows(intRows).Item("Date"), DateTime).AddDays(1).ToString, s_mobile, s_message, s_recurr, myDataSet)
                    Case Else
                End Select
                Delete(s_id, myDataSet)
                timer_checkds.Enabled = True
            End If
        Next intRows

    End Sub

End Class
End Namespace
