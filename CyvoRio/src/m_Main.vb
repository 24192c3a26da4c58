' Runs the same schedule check as c_Timer, but on its own thread. The thread wakes every 100 ms
' and calls checkDS whenever the seconds value has changed, until thread_kill is set. mainSetup
' loads myDataSet and starts the thread; it can succeed only once, since a Thread cannot be
' started twice.
Imports System.Threading

Namespace CyvoRio
Module m_Main
    Dim prevSecond As Integer = DateTime.Now.Second
    ''' <summary>
    ''' Created when the module is first used; as a foreground thread by default, it keeps the
    ''' process alive until its loop exits.
    ''' </summary>
    Dim thread_checkds As New Thread(AddressOf threadFunction)

    Public Sub mainSetup()
        myDataSet = LoadDS()
        startThread()
    End Sub
    Private Sub startThread()
        thread_checkds.Priority = ThreadPriority.Normal
        thread_checkds.Start()
    End Sub

    Private Sub threadFunction()
        Do
            If prevSecond <> DateTime.Now.Second Then
                checkDS()

                ' Read after checkDS returns, so a check that crosses into the next second records
                ' the later second and does not run again for it.
                prevSecond = DateTime.Now.Second
            End If

            Thread.Sleep(100)
        Loop Until thread_kill = True
    End Sub

    Private Sub checkDS()
        Dim intRows As Integer

        ' Rows are walked from the end, as in c_Timer, so rows appended by Add lie past the
        ' current index and are left for a later pass.
        For intRows = myDataSet.Tables("Schedule").Rows.Count - 1 To 0 Step -1
            If DateTime.Compare(myDataSet.Tables("Schedule").Rows(intRows).Item("Date"), DateTime.Now) <= 0 Then

                Dim s_newid, s_id, s_message, s_recurr, s_mobile As String

                ' The same ID format as c_Timer.
                s_newid = Guid.NewGuid().ToString()
                s_id = myDataSet.Tables("Schedule").Rows(intRows).Item("ID")
                s_mobile = myDataSet.Tables("Schedule").Rows(intRows).Item("Mobile")
                s_message = myDataSet.Tables("Schedule").Rows(intRows).Item("Message")
                s_recurr = myDataSet.Tables("Schedule").Rows(intRows).Item("Recurr")

                SendMessage(s_mobile, s_message)

                Application.DoEvents()
                'code just doesn't work without this line

                Select Case s_recurr.ToLower
                    Case "y"
                        Add(s_newid, CType(myDataSet.Tables("Schedule").Rows(intRows).Item("Date"), DateTime).AddYears(1).ToString, s_mobile, s_message, s_recurr, myDataSet)
                    Case "m"
                        Add(s_newid, CType(myDataSet.Tables("Schedule").Rows(intRows).Item("Date"), DateTime).AddMonths(1).ToString, s_mobile, s_message, s_recurr, myDataSet)
                    Case "d"
                        Add(s_newid, CType(myDataSet.Tables("Schedule").Rows(intRows).Item("Date"), DateTime).AddDays(1).ToString, s_mobile, s_message, s_recurr, myDataSet)
                    Case Else
                End Select
                ' Rows whose Recurr is not y, m or d in either letter case are sent once and then
                ' deleted.
                Delete(s_id, myDataSet)
                Application.DoEvents()
            End If
        Next intRows
    End Sub

End Module
End Namespace
