Imports System.IO
Imports System.Reflection
Imports SQLDumper

''' <summary>
''' Drives the Visual Basic main window through its handlers, on the test thread (DISPLAY comes
''' from the caller, e.g. xvfb-run), against the SQL Server and update site stand-ins.
''' </summary>
Public Class MainTests
    Implements IClassFixture(Of StandIns), IDisposable

    Private ReadOnly stands As StandIns
    Private ReadOnly form As Main
    ''' <summary>
    ''' Path.GetTempFileName creates an empty file. xUnit builds a new MainTests for each test, so
    ''' every test gets its own settings file, and Dispose deletes it.
    ''' </summary>
    Private ReadOnly settingsFile As String = Path.GetTempFileName()

    Public Sub New(ByVal stands As StandIns)
        Me.stands = stands
        ' The flag is cleared before the form is built because
        ' StartupOption_IsKept_AndRunsTheCheckAtStart shows that a new Main with the flag set runs
        ' the update check at start and opens flpanel.
        Global.My.MySettings.Default.CheckForUpdate = False
        form = New Main()
        ' Show raises Load, so the form's load-time setup is done before any test calls a handler.
        form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Exit_ClosesTheWindow may already have disposed the form, so Dispose is called only while
        ' it is still alive.
        If Not form.IsDisposed Then form.Dispose()
        File.Delete(settingsFile)
    End Sub

    <Fact>
    Public Sub LoadSettings_ConnectsAndRestoresTheSavedSetup()
        LoadSample(StandIns.Password)

        ' The file stores Customers as [dbo].[Customers], but the list shows dbo.Customers.
        ' Sorting keeps the check independent of the order in which the two names reach lst_final.
        Assert.Equal(New Object() {"dbo.Customers", "dbo.Orders"}, form.lst_final.Items.Cast(Of Object).OrderBy(Function(o) o).ToArray())
        Assert.False(form.lst_tabelas.Items.Contains("dbo.Orders"))
        Assert.Equal(New Object() {"dbo.CustomerOrders"}, form.lst_v_final.Items.Cast(Of Object).ToArray())
        ' UpdateLists fills the columns of the last moved table: only the saved ones are checked.
        Assert.Equal(New Object() {"CustomerId", "Name"}, form.chklist.CheckedItems.Cast(Of Object).ToArray())
        ' More than two items means the unsaved columns are still listed, only unchecked.
        Assert.True(form.chklist.Items.Count > 2)
        Assert.Equal(New Object() {"Name"}, form.chklist_view.CheckedItems.Cast(Of Object).ToArray())
        Assert.True(form.chk_by_table.Checked)
        Assert.False(form.chk_complete_insert.Checked)
        Assert.True(form.chkSortTables.Checked)
        ' The file stores max_filesize as "010", and the box shows "10".
        Assert.Equal("10", form.txt_max_filesize.Text)
        Assert.Equal("/tmp/out", form.txt_output_dir.Text)
        ' predefined="4" picks index 4, the choice that shows the custom encoding text restored
        ' below.
        Assert.Equal(4, form.cmbEncoding.SelectedIndex)
        Assert.Equal("iso-8859-1", form.txtEncoding.Text)
        ' Enabled panels and a visible disconnect button show that the load also connected.
        Assert.True(form.gb_options.Enabled AndAlso form.tabs.Enabled AndAlso form.btn_disconnect.Visible)
    End Sub

    <Fact>
    Public Sub LoadSettings_RefusedLogin_ShowsAborted()
        ' The server refuses the wrong password. LoadSettings then shows a message box, which
        ' MessageBoxText closes and reads.
        Assert.Contains("The process has been aborted", MessageBoxText(Sub() LoadSample("wrong")))
        Assert.Equal(0, form.lst_tabelas.Items.Count)
        Assert.False(form.tabs.Enabled)
        ' The status label carries the login error text from the failed connection.
        Assert.Contains("Login failed", form.lbl_status.Text)
    End Sub

    <Fact>
    Public Sub ClickingAName_ShowsIt_LeavingTheList_RestoresTheHint()
        LoadSample(StandIns.Password)
        form.lst_tabelas.SelectedIndex = 0
        Handler("lst_tabelas_Click", form.lst_tabelas)
        Assert.Equal(form.lst_tabelas.Items(0), form.lblTableName.Text)
        Handler("lst_tabelas_LostFocus", form.lst_tabelas)
        Assert.Equal("Click to see table fullname", form.lblTableName.Text)
        form.lst_v_final.SelectedIndex = 0
        ' lst_views_Click gets lst_v_final as its sender, and the label then shows the view
        ' selected there.
        Handler("lst_views_Click", form.lst_v_final)
        Assert.Equal("dbo.CustomerOrders", form.lblViewName.Text)
        Handler("lst_views_LostFocus", form.lst_v_final)
        Assert.Equal("Click to see view fullname", form.lblViewName.Text)
    End Sub

    <Fact>
    Public Sub Disconnect_ClearsTheListsAndDisablesThePanels()
        LoadSample(StandIns.Password)
        Handler("btn_disconnect_Click")
        ' Counts are never negative, so the sum is zero only when all five lists are empty.
        Assert.Equal(0, form.lst_tabelas.Items.Count + form.lst_final.Items.Count + form.lst_views.Items.Count + form.lst_v_final.Items.Count + form.chklist.Items.Count)
        Assert.False(form.gb_options.Enabled OrElse form.gb_Setting.Enabled OrElse form.gb_process.Enabled OrElse form.tabs.Enabled)
        Assert.True(form.btn_connect.Visible AndAlso form.txt_datasource.Enabled)
    End Sub

    <Fact>
    Public Sub CheckForUpdates_ReportsNewerUpToDateAndFailure()
        ' OfferVersion writes the file that the update check downloads through the proxy set up by
        ' StandIns.
        stands.OfferVersion("9.9.9")
        Handler("CheckForUpdatesToolStripMenuItem_Click")
        Assert.True(form.flpanel.Visible)
        Assert.StartsWith("There is a new version (9.9.9)", form.lbl_check_update.Text)

        ' The offered text equals Functions.Version(), so the check reports no newer version and
        ' hides the Details link.
        stands.OfferVersion(Functions.Version())
        Handler("CheckForUpdatesToolStripMenuItem_Click")
        Assert.Equal("Your version is the Up to Date", form.lbl_check_update.Text)
        Assert.False(form.Details.Visible)

        ' With the file deleted, the download fails with 404. The check then shows Details, and
        ' clicking it shows a box with that error.
        stands.OfferVersion(Nothing)
        Handler("CheckForUpdatesToolStripMenuItem_Click")
        Assert.True(form.Details.Visible)
        Assert.Contains("404", MessageBoxText(Sub() Handler("Details_Clicked", form.Details, New LinkLabelLinkClickedEventArgs(Nothing))))
    End Sub

    <Fact>
    Public Sub StartupOption_IsKept_AndRunsTheCheckAtStart()
        stands.OfferVersion("9.9.9")
        ' False runs first, so the second pass also checks that True replaces a saved False.
        For Each value As Boolean In New Boolean() {False, True}
            form.CheckForUpdatesStartupToolStripMenuItem1.Checked = value
            Handler("CheckForUpdatesStartupToolStripMenuItem1_Click")
            ' Save followed by Reload reads the flag back from storage rather than from memory.
            Global.My.MySettings.Default.Save()
            Global.My.MySettings.Default.Reload()
            Assert.Equal(value, Global.My.MySettings.Default.CheckForUpdate)
            ' A fresh Main reads the saved flag at start. Only when the flag is True does it run
            ' the check against the "9.9.9" offered above and open the panel.
            Using started As New Main()
                started.Show()
                Assert.Equal(value, started.CheckForUpdatesStartupToolStripMenuItem1.Checked)
                Assert.Equal(value, started.flpanel.Visible)
                Assert.Equal(value, started.lbl_check_update.Text.StartsWith("There is a new version"))
            End Using
        Next
    End Sub

    <Fact>
    Public Sub OtherEncoding_ShowsTheCustomEncodingBox()
        Assert.False(form.txtEncoding.Visible)
        ' Setting SelectedIndex raises the combo's change event. Index 4 shows the custom box, and
        ' index 2 hides it again.
        form.cmbEncoding.SelectedIndex = 4
        Assert.True(form.txtEncoding.Visible AndAlso form.lblEncoding.Visible)
        form.cmbEncoding.SelectedIndex = 2
        Assert.False(form.txtEncoding.Visible)
    End Sub

    <Fact>
    Public Sub About_ShowsTheAboutWindow()
        Handler("AboutAuthorToolStripMenuItem_Click")
        ' Single fails unless exactly one About window is open. Closing it afterwards keeps it out
        ' of later tests.
        Dim about As Form = Application.OpenForms.OfType(Of About)().Single()
        Assert.True(about.Visible)
        about.Close()
    End Sub

    <Fact>
    Public Sub Exit_ClosesTheWindow()
        Handler("ExitToolStripMenuItem_Click")
        ' Either outcome is accepted: a closed form may already be disposed, or only hidden.
        Assert.True(form.IsDisposed OrElse Not form.Visible)
    End Sub

    ''' <summary>
    ''' Writes a settings file as the program keeps one (login and password encrypted with the
    ''' form's key) and loads it into the form.
    ''' </summary>
    Private Sub LoadSample(ByVal password As String)
        ' The private constant is read by reflection, so the login and password are encrypted with
        ' the same key the form uses when it loads the file.
        Dim key As String = CStr(GetType(Main).GetField("ENC_KEY", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing))
        Dim enc As New Bririvo.Utilities.Encryption64
        ' The server element uses SQL Server's "host,port" form to reach the port that StandIns
        ' picked.
        File.WriteAllText(settingsFile,
            "<SQLDumper><connection><auth_method>SQL Server Authentication</auth_method>" &
            "<server>127.0.0.1," & stands.SqlPort & "</server><database>Sample</database>" &
            "<login>" & enc.EncryptToBase64String(StandIns.Login, key) & "</login>" &
            "<password>" & enc.EncryptToBase64String(password, key) & "</password></connection>" &
            "<data><tables><table name=""dbo.Orders""/><table name=""[dbo].[Customers]""><columns><column>CustomerId</column><column>Name</column></columns></table></tables>" &
            "<views><view name=""dbo.CustomerOrders""><columns><column>Name</column></columns></view></views><tsql/></data>" &
            "<options one_file_per_table=""1"" insert_column=""0"" generate_script=""0"" max_filesize=""010"" update_if_exists=""1"" sort_tables=""1""/>" &
            "<output setOutputFile=""0""><file>dump.sql</file><folder>/tmp/out</folder><encoding predefined=""4"" custom=""iso-8859-1""/></output></SQLDumper>")
        form.LoadSettings(settingsFile)
    End Sub

    Private Sub Handler(ByVal name As String, Optional ByVal sender As Object = Nothing, Optional ByVal e As EventArgs = Nothing)
        ' Handlers are private instance methods taking (sender, e), and e defaults to
        ' EventArgs.Empty. GetMethod returns Nothing for an unknown name, so a misspelt handler
        ' fails the test with a NullReferenceException.
        GetType(Main).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, New Object() {sender, If(e, EventArgs.Empty)})
    End Sub

    ''' <summary>
    ''' Runs action, closes the message box it shows and returns the box's text fields.
    ''' </summary>
    Private Shared Function MessageBoxText(ByVal action As Action) As String
        Dim text As String = Nothing
        ' The box blocks the action inside its own modal message loop, and that loop still
        ' delivers this timer's Tick on the test thread.
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    Dim box As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType().Name.Contains("MessageBox"))
                    ' The timer may tick before the box appears; returning waits for the next
                    ' tick, 100 ms later.
                    If box Is Nothing Then Return
                    ' Every private string field of the box is joined with "|", so callers can
                    ' search for the message without knowing which field holds it.
                    text = String.Join("|", box.GetType().GetFields(BindingFlags.NonPublic Or BindingFlags.Instance).Where(Function(f) f.FieldType Is GetType(String)).Select(Function(f) CStr(f.GetValue(box))))
                    box.Close()
                End Sub
            timer.Start()
            action()
        End Using
        ' If no box appeared while the action ran, text is still Nothing and the caller's
        ' Assert.Contains fails.
        Return text
    End Function
End Class
