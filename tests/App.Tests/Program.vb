Imports System.Reflection
Imports System.Threading
Imports Xunit.Abstractions
Imports Xunit.Sdk

<Assembly: TestCaseOrderer("ExitLast", "App.Tests")>

''' <summary>
''' Starts the program once through Global.main, on a thread of its own with the schedules in a
''' new folder, and runs each step on the window's thread, answering the dialogs it opens.
''' </summary>
Public Module Program
    ''' <summary>
    ''' The process id in the name keeps concurrent runs from sharing files.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "App.Tests." & Process.GetCurrentProcess().Id)
    Public ReadOnly DeviceLog As String = Path.Combine(Folder, "device.log")
    Public ReadOnly Shown As New List(Of String)
    Public ReadOnly UiThread As New Thread(AddressOf Start)
    Private ReadOnly ready As New ManualResetEvent(False)

    ''' <summary>
    ''' Runs before any member of the module is first used, so the folder exists and DEVICE_LOG is
    ''' set first.
    ''' </summary>
    Sub New()
        Directory.CreateDirectory(Folder)
        Environment.SetEnvironmentVariable("DEVICE_LOG", DeviceLog)
    End Sub

    Private Sub Start()
        MyXSDPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "cyvorio.xsd")
        MyXMLPath = Path.Combine(Folder, "cyvorio.xml")
        ' Idle fires once the message loop is running, after which startForm can take Invoke
        ' calls; main itself blocks on that loop, so it needs a thread of its own.
        AddHandler Application.Idle, Sub() ready.Set()
        main()
    End Sub

    Public Sub Ui(ByVal action As Action)
        SyncLock ready
            ' The lock lets only the first caller start the thread, and a background thread does
            ' not keep the test host alive.
            If Not UiThread.IsAlive AndAlso Not ready.WaitOne(0) Then
                UiThread.IsBackground = True
                UiThread.Start()
                ready.WaitOne()
            End If
        End SyncLock
        ' Invoke waits for the action to finish, and an exception it throws reaches the calling
        ' test.
        startForm.Invoke(action)
    End Sub

    ''' <summary>
    ''' The next dialog that opens is answered with this result, and the text, if given, typed
    ''' into it; Shown gets its message.
    ''' </summary>
    Public Sub Answer(ByVal result As DialogResult, Optional ByVal text As String = Nothing)
        ' A Forms timer ticks on the window's thread even while a modal dialog runs its own loop;
        ' it is disposed at the first modal form found, so it answers one dialog only.
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                For Each dialog As Form In Application.OpenForms.Cast(Of Form).ToList()
                    If dialog.Modal Then
                        timer.Dispose()
                        Dim message = dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                        ' The msgbox_text field is used when present, otherwise the dialog's
                        ' title.
                        Shown.Add(If(message Is Nothing, dialog.Text, CStr(message.GetValue(dialog))))
                        For Each box In dialog.Controls.OfType(Of TextBox)()
                            box.Text = text
                        Next
                        dialog.DialogResult = result
                    End If
                Next
            End Sub
        timer.Start()
    End Sub

    Public Function Row(ByVal message As String) As DataRow
        Dim found As DataRow = Nothing
        Ui(Sub() found = myDataSet.Tables("Schedule").Rows.Cast(Of DataRow).FirstOrDefault(Function(r) CStr(r("Message")) = message))
        Return found
    End Function

    Public Function LogLines() As String()
        ' With no log file yet, the result is an empty array.
        Return If(File.Exists(DeviceLog), File.ReadAllLines(DeviceLog), New String() {})
    End Function
End Module

Public Class ExitLast
    Implements ITestCaseOrderer

    Public Function OrderTestCases(Of TTestCase As ITestCase)(ByVal testCases As IEnumerable(Of TTestCase)) As IEnumerable(Of TTestCase) Implements ITestCaseOrderer.OrderTestCases
        ' False sorts before True, so Exit runs after all the others, which keep their order.
        Return testCases.OrderBy(Function(c) c.TestMethod.Method.Name = "Exit")
    End Function
End Class
