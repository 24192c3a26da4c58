Imports System
Imports System.Threading

Namespace CyvoRio
''' <summary>
''' Background scheduler that checks the shared schedule data set once a second and sends every
''' message that is due.
''' </summary>
Public Class c_Thread

	Private prevSecond As Integer = Now.Second
	Private thread_checkds As New Threading.Thread(AddressOf threadFunction)

	Public Sub mainSetup()
		myDataSet = Xml.LoadDS

		startThread()


	End Sub

	Private Sub startThread()
		thread_checkds.Priority = ThreadPriority.AboveNormal
		thread_checkds.Start()
	End Sub

	''' <summary>
	''' Wakes every 100 ms but calls checkDS, on the window's thread that owns the grid's data, only
	''' when the clock second changes, and stops once thread_kill is set.
	''' </summary>
	Private Sub threadFunction()
		Do
			If prevSecond <> Now.Second And startForm.IsHandleCreated Then
				prevSecond = Now.Second
				startForm.Invoke(New MethodInvoker(AddressOf checkDS))
			End If
			Threading.Thread.Sleep(100)
		Loop Until thread_kill = True
	End Sub

	Private Sub checkDS()

		Dim i As Integer

		For i = myDataSet.Tables("Schedule").Rows.Count - 1 To 0 Step -1
			If CDate(myDataSet.Tables("Schedule").Rows(i).Item("Date")) <= Now Then

				Dim myID As String, myMessage As String, myMobile As String, myRecurr As String
				' Each repeat copy gets an ID of its own, even when several fall due in the same second.
				Dim myNewID As String = Guid.NewGuid().ToString()

				myID = myDataSet.Tables("Schedule").Rows(i).Item("ID")
				myMobile = myDataSet.Tables("Schedule").Rows(i).Item("Mobile")
				myMessage = myDataSet.Tables("Schedule").Rows(i).Item("Message")
				myRecurr = myDataSet.Tables("Schedule").Rows(i).Item("Recurr")

				Application.DoEvents()

				SMS.SendMessage(myMobile, myMessage)

				Application.DoEvents()

				' A repeat is re-added one year, month or day after its stored due date rather
				' than after now; any other code sends only once.
				Select Case myRecurr.ToLower
					Case "y"
						Xml.Add(myNewID, CDate(myDataSet.Tables("Schedule").Rows(i).Item("Date")).AddYears(1).ToString, myMobile, myMessage, myRecurr, myDataSet)
					Case "m"
						Xml.Add(myNewID, CDate(myDataSet.Tables("Schedule").Rows(i).Item("Date")).AddMonths(1).ToString, myMobile, myMessage, myRecurr, myDataSet)
					Case "d"
						Xml.Add(myNewID, CDate(myDataSet.Tables("Schedule").Rows(i).Item("Date")).AddDays(1).ToString, myMobile, myMessage, myRecurr, myDataSet)
					Case Else

				End Select

				Application.DoEvents()

				' The sent row is removed by ID after its repeat copy has been added.
				Xml.Delete(myID, myDataSet)

				Application.DoEvents()
				startForm.menu_time.Text = "SMS Sent: " + Date.Now.ToShortTimeString
				Application.DoEvents()
			End If
		Next
	End Sub

End Class
End Namespace
