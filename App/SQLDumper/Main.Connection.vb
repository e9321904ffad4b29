Namespace SQLDumper
Partial Public Class Main

    ''' <summary>
    ''' Starts unconnected, as btn_disconnect_Click leaves the form, with the combo items in the
    ''' order of Dumper.Types.AuthenticationMethod and Dumper.Types.EncodingTypes, whose values
    ''' are the indices. Runs the update check when the startup option is set.
    ''' </summary>
    Private Sub Main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cmb_auth_method.Items.AddRange(New Object() {Bririvo.Core.Types.AuthenticationMethodDescription.SQLServer, Bririvo.Core.Types.AuthenticationMethodDescription.Windows})
        cmb_auth_method.SelectedIndex = Dumper.Types.AuthenticationMethod.SQLServer
        cmbEncoding.Items.AddRange(New Object() {"ANSI (Default)", "Unicode", "UTF-8", "ASCII", "Other"})
        cmbEncoding.SelectedIndex = Dumper.Types.EncodingTypes.ANSIDefault

        btn_disconnect.Visible = False
        cmb_db.Visible = False
        txtDBName.Visible = False
        lbl_database.Visible = False
        gb_options.Enabled = False
        gb_process.Enabled = False
        gb_Setting.Enabled = False
        tabs.Enabled = False
        btn_execute.Enabled = False
        lbl_start.Visible = False
        lbl_start_time.Visible = False
        lbl_elapsed.Visible = False
        lbl_elapsed_time.Visible = False
        flpanel.Visible = False
        Details.Visible = False
        lnkAlterMethod.Visible = False
        setTableNameToolTipOriginal()
        setViewNameToolTipOriginal()

        CheckForUpdatesStartupToolStripMenuItem1.Checked = My.Settings.CheckForUpdate
        If My.Settings.CheckForUpdate Then CheckForUpdates()
    End Sub

    Private Sub OpenSettingsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenSettingsToolStripMenuItem.Click
        Using dlg As New OpenFileDialog
            dlg.Filter = "xml files (*.xml)|*.xml|All files (*.*)|*.*"
            If dlg.ShowDialog(Me) = DialogResult.OK Then LoadSettings(dlg.FileName)
        End Using
    End Sub

    ''' <summary>
    ''' Connects with the form's fields to database, or when it is empty to the database named in
    ''' txtDBName (or picked in cmb_db), and lists the tables and views into loadedTables, loadedViews and
    ''' the lists. On failure the reason is shown in the status line and False is returned.
    ''' </summary>
    Private Function TryConnect(ByVal database As String) As Boolean
        If database = String.Empty Then database = If(_useDB_Txtbox, txtDBName.Text, cmb_db.Text)
        Dim builder As New SqlClient.SqlConnectionStringBuilder
        builder.DataSource = txt_datasource.Text
        builder.InitialCatalog = database
        If cmb_auth_method.SelectedIndex = Dumper.Types.AuthenticationMethod.Windows Then
            builder.IntegratedSecurity = True
        Else
            builder.UserID = txt_user.Text
            builder.Password = txt_password.Text
        End If

        If DB_Connection IsNot Nothing Then DB_Connection.CloseConnection()
        DB_Connection = New Dumper.Database.DBConnection
        DB_Connection.Provider = Dumper.Types.Providers.SQLClient
        DB_Connection.Open(builder.ConnectionString)
        If Not DB_Connection.Connected Then
            DisplayInfo(DB_Connection.ExceptionMessage, True, False)
            Return False
        End If

        lst_tabelas.Items.Clear()
        lst_final.Items.Clear()
        lst_views.Items.Clear()
        lst_v_final.Items.Clear()
        chklist.Items.Clear()
        chklist_view.Items.Clear()
        Try
            loadedTables = ListObjects(Dumper.Database.DBQuerys.GetAllTables(DB_Connection.ServerVersion), Core.Types.TableType.Table, lst_tabelas)
            loadedViews = ListObjects(Dumper.Database.DBQuerys.GetViews(DB_Connection.ServerVersion), Core.Types.TableType.View, lst_views)
        Catch ex As Exception
            DB_Connection.CloseConnection()
            DisplayInfo(ex.Message, True, False)
            Return False
        End Try

        btn_connect.Visible = False
        btn_disconnect.Visible = True
        txt_datasource.Enabled = False
        cmb_auth_method.Enabled = False
        txt_user.Enabled = False
        txt_password.Enabled = False
        DisplayInfo("Connected to " & DB_Connection.FullServerVersion, False, True)
        Return True
    End Function

    ''' <summary>
    ''' Reads the rows of a GetAllTables or GetViews query (one per column, ordered by object) into
    ''' Table objects and lists their unbracketed owner.name in list. A column that comes once per
    ''' constraint is added once.
    ''' </summary>
    Private Function ListObjects(ByVal query As String, ByVal type As Core.Types.TableType, ByVal list As ListBox) As ArrayList
        Dim objects As New ArrayList
        Dim tbl As Core.Structure.Table = Nothing
        Dim reader As Dumper.Database.DBReader = DB_Connection.CreateCommand(query).ExecuteReader()
        Try
            While reader.Read()
                If tbl Is Nothing OrElse tbl.ID <> CLng(reader.Item("id")) Then
                    tbl = New Core.Structure.Table(CLng(reader.Item("id")), CStr(reader.Item("owner")), CStr(reader.Item("name")), False)
                    tbl.OrderId = CLng(reader.Item("order_id"))
                    tbl.Type = type
                    objects.Add(tbl)
                    list.Items.Add(Core.Commons.Filter.UnsetBrackets(tbl.BigName))
                End If
                If tbl.Columns.Count = 0 OrElse tbl.Columns(tbl.Columns.Count - 1).OrderId <> CLng(reader.Item("colorder")) Then
                    tbl.AddColumn(CStr(reader.Item("name_column")), CInt(reader.Item("colorder")), CStr(reader.Item("name_type")), reader.Item("CONSTRAINT_TYPE").ToString, CInt(reader.Item("isIdentity")) = 1, String.Empty)
                End If
            End While
        Finally
            reader.Close()
        End Try
        Return objects
    End Function

    ''' <summary>
    ''' Returns the table listed as tableName (unbracketed owner.name), or a new Table with ID 0
    ''' when there is none.
    ''' </summary>
    Private Function FindTableInfo(ByVal tableName As String) As Core.Structure.Table
        For Each tbl As Core.Structure.Table In loadedTables
            If Core.Commons.Filter.UnsetBrackets(tbl.BigName) = tableName Then Return tbl
        Next
        Return New Core.Structure.Table()
    End Function

    Private Function FindViewInfo(ByVal viewName As String) As Core.Structure.Table
        For Each view As Core.Structure.Table In loadedViews
            If Core.Commons.Filter.UnsetBrackets(view.BigName) = viewName Then Return view
        Next
        Return New Core.Structure.Table()
    End Function

    ''' <summary>
    ''' Shows the table's columns in chklist, each checked as its Column.Checked.
    ''' </summary>
    Private Sub FillColumns(ByVal tableName As String)
        chklist.Items.Clear()
        For Each col As Core.Structure.Column In FindTableInfo(tableName).Columns
            chklist.Items.Add(col.Name, col.Checked)
        Next
    End Sub

    Private Sub FillViewColumns(ByVal viewName As String)
        chklist_view.Items.Clear()
        For Each col As Core.Structure.Column In FindViewInfo(viewName).Columns
            chklist_view.Items.Add(col.Name, col.Checked)
        Next
    End Sub

    ''' <summary>
    ''' Shows message in the status line: red for an error, green for a success.
    ''' </summary>
    Private Sub DisplayInfo(ByVal message As String, ByVal isError As Boolean, ByVal isSuccess As Boolean)
        lbl_status.Text = message
        lbl_status.ForeColor = If(isError, Color.Red, If(isSuccess, Color.Green, SystemColors.ControlText))
    End Sub

End Class
End Namespace
