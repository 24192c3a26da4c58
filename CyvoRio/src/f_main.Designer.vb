Namespace CyvoRio
Partial Class f_main
    Inherits System.Windows.Forms.Form

    'Form overrides dispose
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents menu_main As System.Windows.Forms.MainMenu
    Friend WithEvents menu_delete As System.Windows.Forms.MenuItem
    Friend WithEvents menu_minimise As System.Windows.Forms.MenuItem
    Friend WithEvents txtbox_mobile As System.Windows.Forms.TextBox
    Friend WithEvents txtbox_message As System.Windows.Forms.TextBox
    Friend WithEvents btn_addSms As System.Windows.Forms.Button
    Friend WithEvents menu_about As System.Windows.Forms.MenuItem
    Friend WithEvents menu_exit As System.Windows.Forms.MenuItem
    Friend WithEvents menu_system As System.Windows.Forms.MenuItem
    Friend WithEvents menu_sms As System.Windows.Forms.MenuItem
    Friend WithEvents lbl_mobile_num As System.Windows.Forms.Label
    Friend WithEvents lbl_message As System.Windows.Forms.Label
    Friend WithEvents dtp_schedule As OpenNETCF.Windows.Forms.DateTimePicker
    Friend WithEvents DataGrid1 As System.Windows.Forms.DataGrid
    Friend WithEvents dtg_s1 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents dtg_c1 As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents dtg_c2 As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents dtg_c3 As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents dtg_c0 As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents nfi As OpenNETCF.Windows.Forms.NotifyIcon
    Friend WithEvents menu_clear As System.Windows.Forms.MenuItem
    Friend WithEvents menu_edit As System.Windows.Forms.MenuItem
    Friend WithEvents menu_seperator As System.Windows.Forms.MenuItem
    Friend WithEvents menu_send As System.Windows.Forms.MenuItem
    Friend WithEvents cmb_recurr As System.Windows.Forms.ComboBox
    Friend WithEvents dtg_c4 As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents menu_time As System.Windows.Forms.MenuItem
    Friend WithEvents lbl_charlen As System.Windows.Forms.Label
    'Required by the Windows Form Designer
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(f_main))
        Me.menu_main = New System.Windows.Forms.MainMenu
        Me.menu_system = New System.Windows.Forms.MenuItem
        Me.menu_about = New System.Windows.Forms.MenuItem
        Me.menu_minimise = New System.Windows.Forms.MenuItem
        Me.menu_exit = New System.Windows.Forms.MenuItem
        Me.menu_sms = New System.Windows.Forms.MenuItem
        Me.menu_delete = New System.Windows.Forms.MenuItem
        Me.menu_clear = New System.Windows.Forms.MenuItem
        Me.menu_seperator = New System.Windows.Forms.MenuItem
        Me.menu_send = New System.Windows.Forms.MenuItem
        Me.menu_edit = New System.Windows.Forms.MenuItem
        Me.txtbox_mobile = New System.Windows.Forms.TextBox
        Me.txtbox_message = New System.Windows.Forms.TextBox
        Me.btn_addSms = New System.Windows.Forms.Button
        Me.lbl_mobile_num = New System.Windows.Forms.Label
        Me.lbl_message = New System.Windows.Forms.Label
        Me.dtp_schedule = New OpenNETCF.Windows.Forms.DateTimePicker
        Me.DataGrid1 = New System.Windows.Forms.DataGrid
        Me.dtg_s1 = New System.Windows.Forms.DataGridTableStyle
        Me.dtg_c0 = New System.Windows.Forms.DataGridTextBoxColumn
        Me.dtg_c1 = New System.Windows.Forms.DataGridTextBoxColumn
        Me.dtg_c2 = New System.Windows.Forms.DataGridTextBoxColumn
        Me.dtg_c3 = New System.Windows.Forms.DataGridTextBoxColumn
        Me.dtg_c4 = New System.Windows.Forms.DataGridTextBoxColumn
        Me.nfi = New OpenNETCF.Windows.Forms.NotifyIcon
        Me.cmb_recurr = New System.Windows.Forms.ComboBox
        Me.menu_time = New System.Windows.Forms.MenuItem
        Me.lbl_charlen = New System.Windows.Forms.Label
        Me.menu_main.MenuItems.Add(Me.menu_system)
        Me.menu_main.MenuItems.Add(Me.menu_sms)
        Me.menu_main.MenuItems.Add(Me.menu_time)
        Me.menu_system.MenuItems.Add(Me.menu_about)
        Me.menu_system.MenuItems.Add(Me.menu_minimise)
        Me.menu_system.MenuItems.Add(Me.menu_exit)
        Me.menu_system.Text = "System"
        Me.menu_about.Text = "About"
        Me.menu_minimise.Text = "Tray"
        Me.menu_exit.Text = "Exit"
        Me.menu_sms.MenuItems.Add(Me.menu_delete)
        Me.menu_sms.MenuItems.Add(Me.menu_clear)
        Me.menu_sms.MenuItems.Add(Me.menu_seperator)
        Me.menu_sms.MenuItems.Add(Me.menu_send)
        Me.menu_sms.MenuItems.Add(Me.menu_edit)
        Me.menu_sms.Text = "SMS"
        Me.menu_delete.Text = "Delete"
        Me.menu_clear.Text = "Clear"
        Me.menu_seperator.Text = "-"
        Me.menu_send.Text = "Send"
        Me.menu_edit.Text = "Edit"
        Me.txtbox_mobile.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.txtbox_mobile.Location = New System.Drawing.Point(64, 8)
        Me.txtbox_mobile.MaxLength = 20
        Me.txtbox_mobile.Size = New System.Drawing.Size(112, 21)
        Me.txtbox_mobile.Text = ""
        Me.txtbox_message.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.txtbox_message.Location = New System.Drawing.Point(64, 32)
        Me.txtbox_message.MaxLength = 160
        Me.txtbox_message.Multiline = True
        Me.txtbox_message.Size = New System.Drawing.Size(168, 56)
        Me.txtbox_message.Text = ""
        Me.btn_addSms.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.btn_addSms.Location = New System.Drawing.Point(8, 56)
        Me.btn_addSms.Size = New System.Drawing.Size(48, 48)
        Me.btn_addSms.Text = "Add"
        Me.lbl_mobile_num.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_mobile_num.ForeColor = System.Drawing.Color.White
        Me.lbl_mobile_num.Location = New System.Drawing.Point(8, 8)
        Me.lbl_mobile_num.Text = "Mobile #"
        Me.lbl_message.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_message.ForeColor = System.Drawing.Color.White
        Me.lbl_message.Location = New System.Drawing.Point(8, 32)
        Me.lbl_message.Text = "Message"
        Me.dtp_schedule.CalendarForeColor = System.Drawing.SystemColors.ControlText
        Me.dtp_schedule.CalendarMonthBackground = System.Drawing.SystemColors.Window
        Me.dtp_schedule.CalendarTitleBackColor = System.Drawing.SystemColors.ActiveCaption
        Me.dtp_schedule.CalendarTitleForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.dtp_schedule.CalendarTrailingForeColor = System.Drawing.SystemColors.GrayText
        Me.dtp_schedule.CustomFormat = "yyyy-MM-dd HH:mm:ss"
        Me.dtp_schedule.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Bold)
        Me.dtp_schedule.Format = OpenNETCF.Windows.Forms.DateTimePickerFormat.[Custom]
        Me.dtp_schedule.Location = New System.Drawing.Point(64, 92)
        Me.dtp_schedule.MaxDate = New Date(9998, 12, 31, 0, 0, 0, 0)
        Me.dtp_schedule.MinDate = New Date(2004, 1, 1, 0, 0, 0, 0)
        Me.dtp_schedule.ShowCheckBox = False
        Me.dtp_schedule.ShowUpDown = False
        Me.dtp_schedule.Size = New System.Drawing.Size(128, 21)
        Me.dtp_schedule.Value = New Date(2004, 11, 1, 0, 0, 0, 0)
        Me.DataGrid1.GridLineColor = System.Drawing.Color.White
        Me.DataGrid1.HeaderBackColor = System.Drawing.Color.SteelBlue
        Me.DataGrid1.HeaderForeColor = System.Drawing.Color.White
        Me.DataGrid1.Location = New System.Drawing.Point(0, 115)
        Me.DataGrid1.Size = New System.Drawing.Size(240, 154)
        Me.DataGrid1.TableStyles.Add(Me.dtg_s1)
        Me.DataGrid1.Text = "DataGrid1"
        Me.dtg_s1.GridColumnStyles.Add(Me.dtg_c0)
        Me.dtg_s1.GridColumnStyles.Add(Me.dtg_c1)
        Me.dtg_s1.GridColumnStyles.Add(Me.dtg_c2)
        Me.dtg_s1.GridColumnStyles.Add(Me.dtg_c3)
        Me.dtg_s1.GridColumnStyles.Add(Me.dtg_c4)
        Me.dtg_s1.MappingName = "Schedule"
        Me.dtg_c0.HeaderText = "ID"
        Me.dtg_c0.MappingName = "ID"
        Me.dtg_c0.NullText = "(null)"
        Me.dtg_c0.Width = 0
        Me.dtg_c1.HeaderText = "Date"
        Me.dtg_c1.MappingName = "Date"
        Me.dtg_c1.NullText = "(null)"
        Me.dtg_c1.Width = 60
        Me.dtg_c2.HeaderText = "Mobile"
        Me.dtg_c2.MappingName = "Mobile"
        Me.dtg_c2.NullText = "(null)"
        Me.dtg_c2.Width = 55
        Me.dtg_c3.HeaderText = "Message"
        Me.dtg_c3.MappingName = "Message"
        Me.dtg_c3.NullText = "(null)"
        Me.dtg_c3.Width = 98
        Me.dtg_c4.HeaderText = "Recurr"
        Me.dtg_c4.MappingName = "Recurr"
        Me.dtg_c4.NullText = "(null)"
        Me.dtg_c4.Width = 0
        Me.nfi.Text = ""
        Me.nfi.Visible = True
        Me.cmb_recurr.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.cmb_recurr.Items.Add("")
        Me.cmb_recurr.Items.Add("y")
        Me.cmb_recurr.Items.Add("m")
        Me.cmb_recurr.Items.Add("d")
        Me.cmb_recurr.Location = New System.Drawing.Point(200, 92)
        Me.cmb_recurr.Size = New System.Drawing.Size(32, 21)
        Me.menu_time.Enabled = False
        Me.menu_time.Text = ""
        Me.lbl_charlen.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_charlen.ForeColor = System.Drawing.Color.White
        Me.lbl_charlen.Location = New System.Drawing.Point(176, 8)
        Me.lbl_charlen.Size = New System.Drawing.Size(56, 16)
        Me.lbl_charlen.Text = "0/160"
        Me.lbl_charlen.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.BackColor = System.Drawing.Color.SteelBlue
        Me.ClientSize = New System.Drawing.Size(237, 269)
        Me.Controls.Add(Me.lbl_charlen)
        Me.Controls.Add(Me.cmb_recurr)
        Me.Controls.Add(Me.DataGrid1)
        Me.Controls.Add(Me.dtp_schedule)
        Me.Controls.Add(Me.btn_addSms)
        Me.Controls.Add(Me.txtbox_message)
        Me.Controls.Add(Me.txtbox_mobile)
        Me.Controls.Add(Me.lbl_message)
        Me.Controls.Add(Me.lbl_mobile_num)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.menu_main
        Me.MinimizeBox = False
        Me.Text = "CyvoRio"

    End Sub

End Class
End Namespace
