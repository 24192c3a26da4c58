' Starts the program: it creates cyvorio.xml when absent, then sets up the shared worker and the
' main form in that order, then runs the form's message loop. Any exception escaping these steps
' is shown as the generic restart message. The module holds the shared paths, the DataSet the
' schedulers read, and the flag that stops the polling loop.
Namespace CyvoRio
Module [Global]
    ''' <summary>
    ''' Built from the assembly name alone, so it points under \Program Files\ on the current drive,
    ''' whatever folder the program was started from.
    ''' </summary>
    Public MyStartupPath As String = "\Program Files\" & System.Reflection.Assembly.GetExecutingAssembly.GetName.Name
    Public MyXSDPath As String = MyStartupPath & "\cyvorio.xsd"
    Public MyXMLPath As String = MyStartupPath & "\cyvorio.xml"
    Public myDataSet As New DataSet
    ''' <summary>
    ''' m_Main's polling loop exits after its next 100 ms sleep once this is True.
    ''' </summary>
    Public thread_kill As Boolean = False

    Public startThread As New c_Thread
    Public startForm As New f_main

    Public Sub main()                               'instantiate main objects
        Try
            ' Only the XML file is generated; cyvorio.xsd must already exist for LoadDS.
            If Not System.IO.File.Exists(MyXMLPath) Then
                Generate()
            End If

            startThread.mainSetup()
            startForm.mainSetup()

            Application.Run(startForm)
        Catch ex As Exception
            MessageBox.Show(errorcode(4), "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
        End Try
    End Sub

    ''' <summary>
    ''' Codes without a Case, such as 5, return Nothing because the function value is never assigned
    ''' for them.
    ''' </summary>
    Public Function errorcode(ByVal int As Integer) As String
        Select Case int
            Case 0
                errorcode = "CyvoRio v0.5BETA"
            Case 1
                errorcode = "Please select a row to delete"
            Case 2
                errorcode = "Please enter data"
            Case 3
                errorcode = "Beta"
            Case 4
                errorcode = "An unexpected error has occured, please restart application"
            Case 79
                errorcode = "Coded by Lee Morgan/NightOwl^ on 29th October 2004" & vbCrLf & "Copyright(C) 2004" & vbCrLf & vbCrLf & "http://www.photo-corner.example/photography" & vbCrLf & vbCrLf & "Click YES to send a SMS to me (to say hi!) or simply click NO :)"
            Case Else
        End Select
    End Function
End Module
End Namespace
