' Declares the designer half of the main window: the controls for the connection settings, the
' dump options, the paired table and view lists, progress and timing, the menu and a status strip,
' plus the constants and state that the form's logic shares. Every control field is declared
' WithEvents, so handlers marked with Handles follow whichever instance the field holds. The
' constructor builds the controls through InitializeComponent before anything touches them.
' Dispose frees the components container and then the base form, in that order.
Imports System.ComponentModel
Imports System.Runtime.InteropServices.Marshal
Namespace SQLDumper
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Main
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents fields stay Nothing until InitializeComponent assigns them, so no control can be
    ''' used before the constructor has run; assigning a new instance moves any Handles-bound
    ''' handlers to it.
    ''' </summary>
    Friend WithEvents tabs As System.Windows.Forms.TabControl
    Friend WithEvents tsql As System.Windows.Forms.TabPage
    Friend WithEvents txt_outputfiles As System.Windows.Forms.TextBox
    Friend WithEvents btn_browse As System.Windows.Forms.Button
    Friend WithEvents txt_output_dir As System.Windows.Forms.TextBox
    Friend WithEvents lbl_directory As System.Windows.Forms.Label
    Friend WithEvents chk_define_output As System.Windows.Forms.CheckBox
    Friend WithEvents lbl_user As System.Windows.Forms.Label
    Friend WithEvents txt_password As System.Windows.Forms.TextBox
    Friend WithEvents txt_user As System.Windows.Forms.TextBox
    Friend WithEvents txt_datasource As System.Windows.Forms.TextBox
    Friend WithEvents lbl_database As System.Windows.Forms.Label
    Friend WithEvents lbl_datasource As System.Windows.Forms.Label
    Friend WithEvents lbl_password As System.Windows.Forms.Label
    Friend WithEvents btn_connect As System.Windows.Forms.Button
    Friend WithEvents chk_update As System.Windows.Forms.CheckBox
    Friend WithEvents chk_complete_insert As System.Windows.Forms.CheckBox
    Friend WithEvents chk_by_table As System.Windows.Forms.CheckBox
    Friend WithEvents tables As System.Windows.Forms.TabPage
    ''' <summary>
    ''' lst_tabelas and lst_final are a pair of plain ListBox controls whose items are Objects, so
    ''' code reading them must cast back to whatever type was added.
    ''' </summary>
    Friend WithEvents lst_tabelas As System.Windows.Forms.ListBox
    Friend WithEvents views As System.Windows.Forms.TabPage
    Friend WithEvents lst_final As System.Windows.Forms.ListBox
    Friend WithEvents btn_none As System.Windows.Forms.Button
    Friend WithEvents btn_to_left As System.Windows.Forms.Button
    Friend WithEvents btn_to_right As System.Windows.Forms.Button
    Friend WithEvents btn_all As System.Windows.Forms.Button
    Friend WithEvents btn_v_none As System.Windows.Forms.Button
    Friend WithEvents btn_v_to_left As System.Windows.Forms.Button
    Friend WithEvents btn_v_to_right As System.Windows.Forms.Button
    Friend WithEvents btn_v_all As System.Windows.Forms.Button
    ''' <summary>
    ''' The view page repeats the table page's layout with its own list pair and its own four
    ''' buttons; changes to one page are not mirrored on the other.
    ''' </summary>
    Friend WithEvents lst_v_final As System.Windows.Forms.ListBox
    Friend WithEvents lst_views As System.Windows.Forms.ListBox
    Friend WithEvents btn_execute As System.Windows.Forms.Button
    ''' <summary>
    ''' A CheckedListBox tracks checked state apart from selection, so CheckedItems and
    ''' SelectedItems can differ for the same list.
    ''' </summary>
    Friend WithEvents chklist As System.Windows.Forms.CheckedListBox
    Friend WithEvents txt_max_filesize As System.Windows.Forms.TextBox
    Friend WithEvents lbl_max_filesize As System.Windows.Forms.Label
    Friend WithEvents gb_process As System.Windows.Forms.GroupBox
    Friend WithEvents lbl_percent As System.Windows.Forms.Label
    Friend WithEvents prgBar As System.Windows.Forms.ProgressBar
    Friend WithEvents lbl_status As System.Windows.Forms.Label
    Friend WithEvents gb_connection As System.Windows.Forms.GroupBox
    Friend WithEvents gb_options As System.Windows.Forms.GroupBox
    Friend WithEvents gb_Setting As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' A RichTextBox is used here rather than a TextBox; its Text property returns plain text
    ''' without formatting.
    ''' </summary>
    Friend WithEvents txt_tsql As System.Windows.Forms.RichTextBox
    Friend WithEvents lbl_elapsed_time As System.Windows.Forms.Label
    Friend WithEvents lbl_start_time As System.Windows.Forms.Label
    Friend WithEvents lbl_start As System.Windows.Forms.Label
    Friend WithEvents lbl_elapsed As System.Windows.Forms.Label
    ''' <summary>
    ''' A Windows.Forms.Timer raises Tick on the UI thread, so its handler may update labels
    ''' directly, but it cannot fire while that thread is busy inside a long-running call.
    ''' </summary>
    Friend WithEvents gTimer As System.Windows.Forms.Timer
    Friend WithEvents lbl_warning_sql_extension As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lbl_copyright As System.Windows.Forms.Label
    Friend WithEvents lbl_authentication_method As System.Windows.Forms.Label
    Friend WithEvents cmb_auth_method As System.Windows.Forms.ComboBox
    Friend WithEvents chk_create_script As System.Windows.Forms.CheckBox
    Friend WithEvents lbl_tblname_query As System.Windows.Forms.Label
    Friend WithEvents txt_tblname_query As System.Windows.Forms.TextBox
    Friend WithEvents lbl_query_tsql As System.Windows.Forms.Label
    Friend WithEvents lbl_warning_tsql As System.Windows.Forms.Label
    Friend WithEvents gMenuStrip As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenSettingsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveSettingsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckForUpdatesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutAuthorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmb_db As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents flpanel As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents lbl_title_check As System.Windows.Forms.Label
    Friend WithEvents lbl_check_update As System.Windows.Forms.Label
    ''' <summary>
    ''' stat1 and the StatusItem fields use the StatusLabel library's own types rather than
    ''' System.Windows.Forms types.
    ''' </summary>
    Friend WithEvents stat1 As StatusLabel.StatusLabel
    Friend WithEvents StatusItem4 As StatusLabel.StatusItem
    Friend WithEvents StatusItem5 As StatusLabel.StatusItem
    Friend WithEvents StatusItem6 As StatusLabel.StatusItem
    Friend WithEvents StatusItem1 As StatusLabel.StatusItem
    Friend WithEvents btnClosePanel As System.Windows.Forms.Button
    Friend WithEvents chkSortTables As System.Windows.Forms.CheckBox
    Friend WithEvents lblTableName As System.Windows.Forms.Label
    Friend WithEvents lblViewName As System.Windows.Forms.Label
    Friend WithEvents chklist_view As System.Windows.Forms.CheckedListBox
    Friend WithEvents Details As System.Windows.Forms.LinkLabel
    Friend WithEvents txtDBName As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents btn_disconnect As System.Windows.Forms.Button
    Friend WithEvents OptionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckForUpdatesStartupToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents txtEncoding As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents cmbEncoding As System.Windows.Forms.ComboBox
    Friend WithEvents lblEncoding As System.Windows.Forms.Label
    Friend WithEvents lnkAlterMethod As System.Windows.Forms.LinkLabel

    Private Const URL_CHECK_UPDATES As String = "http://www.dumper-tools.example/files/sqldumper_version.txt"
    Private Const URL_SQLDUMPER As String = "http://www.dumper-tools.example/"
    ''' <summary>
    ''' Stays Nothing until a connection object is assigned, so any member call on it before then
    ''' throws NullReferenceException.
    ''' </summary>
    Private DB_Connection As SQLDumper.Dumper.Database.DBConnection
    ''' <summary>
    ''' With no As clause, the constant takes its type from the literal: String here, Integer for
    ''' LIMIT_REFRESH, and Long for the 250 only because of its explicit clause.
    ''' </summary>
    Private Const FILE_EXTENSION = ".sql"
    ''' <summary>
    ''' ControlChars.NewLine is a carriage return plus line feed, so the separator is the two
    ''' letters GO followed by CRLF; SQL Server tools treat GO as a batch separator only when it
    ''' stands on its own line.
    ''' </summary>
    Private Const REGISTER_SEPARATOR_SQLSERVER = "GO" & ControlChars.NewLine ' SQL Server 2005/2008
    Private Const LIMIT_REFRESH = 1000
    ''' <summary>
    ''' Values in MB are compared against this limit; a database measured at 300 exceeds 250 and
    ''' would trigger the warning, while exactly 250 does not exceed it.
    ''' </summary>
    Private Const RECOMMENDED_DB_SIZE_WARNING As Long = 250 'Database size in MB above which a warning is shown
    'Encrypt Key
    Private Const ENC_KEY As String = "YOUR_ENCRYPTION_KEY"

    ''' <summary>
    ''' ArrayList items are typed as Object, so every read from loadedViews or loadedTables needs a cast back
    ''' to the stored type.
    ''' </summary>
    Private loadedViews As ArrayList
    ''' <summary>
    ''' Like loadedViews, this field is Nothing until a list is assigned to it, so code must create
    ''' the list before adding to it or counting it.
    ''' </summary>
    Private loadedTables As ArrayList

    'Global Variables
    Private g_msg_count As Long

    ''' <summary>
    ''' Defaults to False until set.
    ''' </summary>
    Private _useDB_Txtbox As Boolean
    Private CheckUpdate_ExceptionErrorMessage As String

    ''' <summary>
    ''' Dim at class level declares a Private field; it is Nothing until assigned.
    ''' </summary>
    Dim decimal_sep As String

    ''' <summary>
    ''' DebuggerNonUserCode makes the debugger step over this constructor.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Runs only on an explicit Dispose (disposing True), not from the finalizer; components
        ' can be Nothing when the designer added nothing to the container.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Always called, even when components is Nothing, so the base form still releases its
        ' window handle.
        MyBase.Dispose(disposing)
    End Sub
End Class
End Namespace
