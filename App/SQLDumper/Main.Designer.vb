Namespace SQLDumper
Partial Public Class Main

    ''' <summary>
    ''' Creates the controls the form's code uses, laid out in plain rows: connection and options
    ''' at the top, the tables, views and T-SQL tabs in the middle, output and process at the
    ''' bottom, and the update panel over the middle (hidden until a check runs).
    ''' </summary>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.SuspendLayout()

        'Menu
        Me.FileToolStripMenuItem = New ToolStripMenuItem("&File")
        Me.OpenSettingsToolStripMenuItem = New ToolStripMenuItem("&Open Settings...")
        Me.ToolStripSeparator1 = New ToolStripSeparator()
        Me.ExitToolStripMenuItem = New ToolStripMenuItem("E&xit")
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {Me.OpenSettingsToolStripMenuItem, Me.ToolStripSeparator1, Me.ExitToolStripMenuItem})
        Me.OptionsToolStripMenuItem = New ToolStripMenuItem("&Options")
        Me.CheckForUpdatesStartupToolStripMenuItem1 = New ToolStripMenuItem("Check for updates at startup") With {.CheckOnClick = True}
        Me.OptionsToolStripMenuItem.DropDownItems.Add(Me.CheckForUpdatesStartupToolStripMenuItem1)
        Me.AboutToolStripMenuItem = New ToolStripMenuItem("&Help")
        Me.CheckForUpdatesToolStripMenuItem = New ToolStripMenuItem("Check for &updates")
        Me.AboutAuthorToolStripMenuItem = New ToolStripMenuItem("&About")
        Me.AboutToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {Me.CheckForUpdatesToolStripMenuItem, Me.AboutAuthorToolStripMenuItem})
        Me.gMenuStrip = New MenuStrip()
        Me.gMenuStrip.Items.AddRange(New ToolStripItem() {Me.FileToolStripMenuItem, Me.OptionsToolStripMenuItem, Me.AboutToolStripMenuItem})

        'Update panel
        Me.flpanel = Place(Me, New FlowLayoutPanel() With {.FlowDirection = FlowDirection.TopDown, .WrapContents = False, .BorderStyle = BorderStyle.FixedSingle, .BackColor = SystemColors.Info, .Padding = New Padding(6)}, 230, 140, 324, 250, "")
        Me.lbl_title_check = Place(Me.flpanel, New Label() With {.Font = New Font(Me.Font, FontStyle.Bold)}, 0, 0, 300, 20, "Checking for updates")
        Me.stat1 = Place(Me.flpanel, New StatusLabel.StatusLabel(), 0, 0, 300, 80, "")
        Me.StatusItem1 = New StatusLabel.StatusItem() With {.Name = "StatusItem1", .Text = "Preparing the request"}
        Me.StatusItem4 = New StatusLabel.StatusItem() With {.Name = "StatusItem4", .Text = "Contacting the site"}
        Me.StatusItem5 = New StatusLabel.StatusItem() With {.Name = "StatusItem5", .Text = "Reading the available version"}
        Me.StatusItem6 = New StatusLabel.StatusItem() With {.Name = "StatusItem6", .Text = "Comparing versions"}
        For Each item As StatusLabel.StatusItem In New StatusLabel.StatusItem() {Me.StatusItem1, Me.StatusItem4, Me.StatusItem5, Me.StatusItem6}
            Me.stat1.Items.Add(item)
        Next
        Me.lbl_check_update = Place(Me.flpanel, New Label(), 0, 0, 300, 40, "")
        Me.Details = Place(Me.flpanel, New LinkLabel(), 0, 0, 300, 18, "Details")
        Me.lnkAlterMethod = Place(Me.flpanel, New LinkLabel(), 0, 0, 300, 18, "Check the version in the browser")
        Me.btnClosePanel = Place(Me.flpanel, New Button(), 0, 0, 80, 24, "Close")

        'Connection
        Me.gb_connection = Place(Me, New GroupBox(), 8, 30, 380, 190, "Connection")
        Me.lbl_authentication_method = Place(Me.gb_connection, New Label(), 10, 23, 110, 20, "Authentication:")
        Me.cmb_auth_method = Place(Me.gb_connection, New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList}, 125, 20, 245, 21, "")
        Me.lbl_datasource = Place(Me.gb_connection, New Label(), 10, 51, 110, 20, "Server:")
        Me.txt_datasource = Place(Me.gb_connection, New TextBox(), 125, 48, 245, 20, "")
        Me.lbl_user = Place(Me.gb_connection, New Label(), 10, 79, 110, 20, "Login:")
        Me.txt_user = Place(Me.gb_connection, New TextBox(), 125, 76, 245, 20, "")
        Me.lbl_password = Place(Me.gb_connection, New Label(), 10, 107, 110, 20, "Password:")
        Me.txt_password = Place(Me.gb_connection, New TextBox() With {.PasswordChar = "*"c}, 125, 104, 245, 20, "")
        Me.lbl_database = Place(Me.gb_connection, New Label(), 10, 135, 110, 20, "Database:")
        Me.cmb_db = Place(Me.gb_connection, New ComboBox(), 125, 132, 245, 21, "")
        Me.txtDBName = Place(Me.gb_connection, New TextBox(), 125, 132, 245, 20, "")
        Me.btn_connect = Place(Me.gb_connection, New Button(), 270, 158, 100, 24, "Connect")
        Me.btn_disconnect = Place(Me.gb_connection, New Button(), 270, 158, 100, 24, "Disconnect")

        'Options
        Me.gb_options = Place(Me, New GroupBox(), 396, 30, 380, 190, "Options")
        Me.chk_by_table = Place(Me.gb_options, New CheckBox(), 10, 20, 360, 22, "One file per table")
        Me.chk_complete_insert = Place(Me.gb_options, New CheckBox(), 10, 44, 360, 22, "Insert with column names")
        Me.chk_update = Place(Me.gb_options, New CheckBox(), 10, 68, 360, 22, "Update the row if it exists")
        Me.chk_create_script = Place(Me.gb_options, New CheckBox(), 10, 92, 360, 22, "Generate the schema script")
        Me.chkSortTables = Place(Me.gb_options, New CheckBox(), 10, 116, 360, 22, "Sort tables by their references")
        Me.lbl_max_filesize = Place(Me.gb_options, New Label(), 10, 147, 140, 20, "Max file size (MB):")
        Me.txt_max_filesize = Place(Me.gb_options, New TextBox(), 155, 144, 80, 20, "")

        'Tables, views and T-SQL
        Me.tabs = Place(Me, New TabControl(), 8, 226, 768, 232, "")
        Me.tables = Place(Me.tabs, New TabPage(), 0, 0, 760, 206, "Tables")
        Me.lst_tabelas = Place(Me.tables, New ListBox(), 6, 6, 240, 170, "")
        Me.lst_final = Place(Me.tables, New ListBox(), 252, 6, 240, 170, "")
        Me.chklist = Place(Me.tables, New CheckedListBox(), 498, 6, 252, 170, "")
        Me.lblTableName = Place(Me.tables, New Label(), 6, 180, 744, 20, "")
        Me.views = Place(Me.tabs, New TabPage(), 0, 0, 760, 206, "Views")
        Me.lst_views = Place(Me.views, New ListBox(), 6, 6, 240, 170, "")
        Me.lst_v_final = Place(Me.views, New ListBox(), 252, 6, 240, 170, "")
        Me.chklist_view = Place(Me.views, New CheckedListBox(), 498, 6, 252, 170, "")
        Me.lblViewName = Place(Me.views, New Label(), 6, 180, 744, 20, "")
        Me.tsql = Place(Me.tabs, New TabPage(), 0, 0, 760, 206, "T-SQL")
        Me.lbl_tblname_query = Place(Me.tsql, New Label(), 6, 9, 100, 20, "Table name:")
        Me.txt_tblname_query = Place(Me.tsql, New TextBox(), 110, 6, 300, 20, "")
        Me.lbl_query_tsql = Place(Me.tsql, New Label(), 6, 34, 100, 20, "Query:")
        Me.txt_tsql = Place(Me.tsql, New RichTextBox(), 6, 54, 744, 144, "")

        'Output
        Me.gb_Setting = Place(Me, New GroupBox(), 8, 464, 380, 130, "Output")
        Me.chk_define_output = Place(Me.gb_Setting, New CheckBox(), 10, 18, 140, 22, "Output file:")
        Me.txt_outputfiles = Place(Me.gb_Setting, New TextBox(), 155, 18, 215, 20, "")
        Me.lbl_directory = Place(Me.gb_Setting, New Label(), 10, 47, 140, 20, "Folder:")
        Me.txt_output_dir = Place(Me.gb_Setting, New TextBox(), 155, 44, 215, 20, "")
        Me.Label10 = Place(Me.gb_Setting, New Label(), 10, 73, 140, 20, "Encoding:")
        Me.cmbEncoding = Place(Me.gb_Setting, New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList}, 155, 70, 215, 21, "")
        Me.lblEncoding = Place(Me.gb_Setting, New Label(), 10, 101, 140, 20, "Custom encoding:")
        Me.txtEncoding = Place(Me.gb_Setting, New TextBox(), 155, 98, 215, 20, "")

        'Process
        Me.gb_process = Place(Me, New GroupBox(), 396, 464, 380, 130, "Process")
        Me.prgBar = Place(Me.gb_process, New ProgressBar(), 10, 20, 360, 20, "")
        Me.lbl_start = Place(Me.gb_process, New Label(), 10, 48, 80, 20, "Started:")
        Me.lbl_start_time = Place(Me.gb_process, New Label(), 95, 48, 150, 20, "")
        Me.lbl_elapsed = Place(Me.gb_process, New Label(), 10, 70, 80, 20, "Elapsed:")
        Me.lbl_elapsed_time = Place(Me.gb_process, New Label(), 95, 70, 150, 20, "")
        Me.btn_execute = Place(Me.gb_process, New Button(), 270, 96, 100, 24, "Execute")

        Me.lbl_status = Place(Me, New Label(), 8, 600, 768, 20, "")
        Me.Controls.Add(Me.gMenuStrip)
        Me.MainMenuStrip = Me.gMenuStrip
        Me.flpanel.BringToFront()
        Me.ClientSize = New Size(784, 626)
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "SQLDumper"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    ''' <summary>
    ''' Sets a control's bounds and text, adds it to parent and returns it.
    ''' </summary>
    Private Function Place(Of T As Control)(ByVal parent As Control, ByVal ctl As T, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal text As String) As T
        ctl.SetBounds(x, y, width, height)
        ctl.Text = text
        parent.Controls.Add(ctl)
        Return ctl
    End Function
End Class
End Namespace
