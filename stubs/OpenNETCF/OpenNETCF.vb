' Stand-in for the OpenNETCF Smart Device Framework, which no package registry serves: only the
' members that the VB program calls, handing on to Windows Forms.
Imports System.Windows.Forms

Namespace OpenNETCF.Windows.Forms

    Public Enum DateTimePickerFormat
        [Long] = 1
        [Short] = 2
        Time = 4
        [Custom] = 8
    End Enum

    Public Class DateTimePicker
        Inherits System.Windows.Forms.DateTimePicker

        Public Shadows Property Format() As DateTimePickerFormat
            Get
                Return CType(MyBase.Format, DateTimePickerFormat)
            End Get
            Set(ByVal value As DateTimePickerFormat)
                MyBase.Format = CType(value, System.Windows.Forms.DateTimePickerFormat)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Tray icon: shown through the desktop's NotifyIcon, whose click raises Click.
    ''' </summary>
    Public Class NotifyIcon
        Inherits System.ComponentModel.Component

        Private ReadOnly icon As New System.Windows.Forms.NotifyIcon

        Public Event Click As EventHandler

        Public Sub New()
            icon.Icon = System.Drawing.SystemIcons.Application
            AddHandler icon.Click, Sub(sender, e) RaiseEvent Click(Me, e)
        End Sub

        Public Property Text() As String
            Get
                Return icon.Text
            End Get
            Set(ByVal value As String)
                icon.Text = value
            End Set
        End Property

        Public Property Visible() As Boolean
            Get
                Return icon.Visible
            End Get
            Set(ByVal value As Boolean)
                icon.Visible = value
            End Set
        End Property

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then icon.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace

Namespace OpenNETCF.Win32

    Public Class Win32Window

        ''' <summary>
        ''' The handle of the open form that holds the mouse capture, or zero.
        ''' </summary>
        Public Shared Function GetCapture() As IntPtr
            For Each f As Form In Application.OpenForms
                If f.Capture Then Return f.Handle
            Next
            Return IntPtr.Zero
        End Function

        ''' <summary>
        ''' Brings the open form with this handle to the front.
        ''' </summary>
        Public Shared Sub SetForegroundWindow(ByVal hWnd As IntPtr)
            For Each f As Form In Application.OpenForms
                If f.Handle = hWnd Then f.Activate()
            Next
        End Sub

    End Class

End Namespace
