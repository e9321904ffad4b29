' Handles the main form's work of restoring a saved XML settings file, running a four-step online
' update check, showing full table and view names, reporting messages, disconnecting and choosing
' the output encoding. LoadSettings drives the restore: it fills the connection fields and calls
' TryConnect, then marks saved tables, views and columns as checked. UpdateLists then moves the
' checked names into the final lists, and the options and output settings are applied last. Shared
' form state such as _useDB_Txtbox and CheckUpdate_ExceptionErrorMessage links these handlers to
' the rest of the form. The Dumper.Types enums tie combo-box indices to authentication and
' encoding choices.
Imports System.Net
Imports System.IO
Imports System.Xml

Namespace SQLDumper
Partial Public Class Main
    Inherits System.Windows.Forms.Form

#Region "Load Settings"
    ''' <summary>
    ''' Restores a saved settings file into the form and reconnects. Any exception ends the load
    ''' with its message shown, and the controls set before the failing step keep their new values.
    ''' </summary>
    Sub LoadSettings(ByVal filepath As String)
        Try
            Dim doc As XmlDocument

            doc = New XmlDocument()
            ' With no resolver, Load does not fetch external DTDs or entities that the settings
            ' file refers to.
            doc.XmlResolver = Nothing
            Dim XMLElem As Xml.XmlElement
            Dim root As XmlElement
            doc.Load(filepath)

            ' A file without a SQLDumper root element is ignored and nothing on the form changes.
            If IsNothing(doc.Item("SQLDumper")) = False Then
                root = doc.Item("SQLDumper")
                If root.HasChildNodes Then
                    Dim ok As Boolean
                    ' When the root has children, the connection, data, options and output
                    ' elements must all exist; a missing one makes the next member access throw
                    ' into the outer Catch.
                    XMLElem = root.Item("connection")
                    If XMLElem.HasChildNodes Then
                        ' Depends on setting Text selecting the combo item with the same text, so
                        ' that the SelectedIndex test below sees the saved method.
                        cmb_auth_method.Text = LoadItemData(XMLElem, "auth_method")
                        txt_datasource.Text = LoadItemData(XMLElem, "server")
                        txtDBName.Text = LoadItemData(XMLElem, "database").Trim
                        ' Set before connecting; btn_disconnect_Click sets it back to False.
                        _useDB_Txtbox = True
                        ' Both credential fields are cleared first, so a file that uses Windows
                        ' authentication leaves no earlier login in them.
                        txt_user.Text = String.Empty
                        txt_password.Text = String.Empty
                        ' Windows authentication reads no login or password.
                        If cmb_auth_method.SelectedIndex = Dumper.Types.AuthenticationMethod.Windows Then
                            ok = TryConnect("")
                        Else
                            Dim encryption As Encryption64
                            encryption = New Encryption64
                            ' The saved login and password are Base64 strings decrypted with
                            ' ENC_KEY into the text boxes before TryConnect is called.
                            txt_user.Text = encryption.DecryptFromBase64String(LoadItemData(XMLElem, "login"), ENC_KEY)
                            txt_password.Text = encryption.DecryptFromBase64String(LoadItemData(XMLElem, "password"), ENC_KEY)
                            encryption = Nothing
                            ok = TryConnect("")
                        End If
                    End If
                    ' ok starts False, so a connection element with no children also takes the
                    ' abort branch.
                    If ok Then
                        cmb_db.Visible = False
                        lbl_database.Visible = True
                        txtDBName.Visible = True
                        gb_options.Enabled = True
                        gb_process.Enabled = True
                        gb_Setting.Enabled = True
                        tabs.Enabled = True
                        btn_execute.Enabled = True
                    Else
                        ' On failure the database name is cleared, and the data, options and
                        ' output sections are not applied.
                        txtDBName.Text = String.Empty
                        ErrorMessage("The process has been aborted", "")
                        Exit Sub
                    End If
                End If

                XMLElem = root.Item("data")
                If XMLElem.HasChildNodes Then
                    Dim node As XmlNode
                    Dim attr As XmlAttribute
                    Dim mytable As Core.Structure.Table
                    Dim mycolumn As Core.Structure.Column
                    Dim child As Xml.XmlElement

                    '**** Tables ****
                    If XMLElem.Item("tables").HasChildNodes Then
                        For Each node In XMLElem.Item("tables").ChildNodes
                            ' Only the first attribute of each node is read, so the saved name
                            ' must be that attribute; it passes through Filter.UnsetBrackets
                            ' before the lookup.
                            attr = node.Attributes(0)
                            mytable = FindTableInfo(Core.Commons.Filter.UnsetBrackets(attr.Value))
                            ' Entries whose looked-up table has an ID of 0 or less are skipped and
                            ' stay unchecked.
                            If mytable.ID > 0 Then
                                mytable.Checked = True
                                ' All columns are unchecked first, so only those listed under
                                ' columns end up checked; a table with no columns element keeps
                                ' every column unchecked.
                                For Each mycolumn In mytable.Columns
                                    mycolumn.Checked = False
                                Next
                                If IsNothing(node.Item("columns")) = False Then
                                    If node.Item("columns").HasChildNodes Then
                                        For Each child In node.Item("columns").ChildNodes
                                            ' Each listed name must resolve to a column, because
                                            ' the result is used without a check.
                                            mycolumn = mytable.FindColumn(child.InnerText)
                                            mycolumn.Checked = True
                                        Next
                                    End If
                                End If
                            End If
                        Next
                    End If
                    '**** Views ****

                    If XMLElem.Item("views").HasChildNodes Then
                        ' Views follow the same rules as tables, but are looked up through
                        ' FindViewInfo.
                        For Each node In XMLElem.Item("views").ChildNodes
                            attr = node.Attributes(0)
                            mytable = FindViewInfo(Core.Commons.Filter.UnsetBrackets(attr.Value))
                            If mytable.ID > 0 Then
                                mytable.Checked = True
                                For Each mycolumn In mytable.Columns
                                    mycolumn.Checked = False
                                Next
                                If IsNothing(node.Item("columns")) = False Then
                                    If node.Item("columns").HasChildNodes Then
                                        For Each child In node.Item("columns").ChildNodes
                                            mycolumn = mytable.FindColumn(child.InnerText)
                                            mycolumn.Checked = True
                                        Next
                                    End If
                                End If
                            End If
                        Next
                    End If
                    ' The name and query are read as attributes of the data element itself; the
                    ' tsql child only has to exist and have content for them to be read.
                    If XMLElem.Item("tsql").HasChildNodes Then
                        txt_tblname_query.Text = LoadAttrValue(XMLElem, "name")
                        txt_tsql.Text = LoadAttrValue(XMLElem, "query")
                    End If
                End If

                ' Must run after the data section has set Checked flags, because it moves only the
                ' checked tables and views into the final lists.
                UpdateLists()
                XMLElem = root.Item("options")
                ' CBool and CInt throw on an empty string, so every options attribute must be
                ' present; a missing one ends the load in the Catch after the connection and lists
                ' are already applied.
                chk_by_table.Checked = CBool(LoadAttrValue(XMLElem, "one_file_per_table"))
                chk_complete_insert.Checked = CBool(LoadAttrValue(XMLElem, "insert_column"))
                chk_create_script.Checked = CBool(LoadAttrValue(XMLElem, "generate_script"))
                ' The round trip through CInt normalises the stored text, e.g. "10.0" is shown as
                ' 10.
                txt_max_filesize.Text = CInt(LoadAttrValue(XMLElem, "max_filesize")).ToString
                chk_update.Checked = CBool(LoadAttrValue(XMLElem, "update_if_exists"))
                chkSortTables.Checked = CBool(LoadAttrValue(XMLElem, "sort_tables"))

                XMLElem = root.Item("output")
                ' Read even when output has no children; it also decides whether txt_outputfiles
                ' can be edited.
                chk_define_output.Checked = CBool(LoadAttrValue(XMLElem, "setOutputFile"))
                If XMLElem.HasChildNodes Then
                    If chk_define_output.Checked = True Then
                        txt_outputfiles.Enabled = True
                    Else
                        txt_outputfiles.Enabled = False
                    End If
                    txt_outputfiles.Text = LoadItemData(XMLElem, "file")
                    txt_output_dir.Text = LoadItemData(XMLElem, "folder")
                    ' custom is read before predefined, because setting SelectedIndex fires
                    ' cmbEncoding_SelectedIndexChanged, which empties txtEncoding again for any
                    ' choice but Other.
                    XMLElem = XMLElem.Item("encoding")
                    txtEncoding.Text = LoadAttrValue(XMLElem, "custom")
                    ' predefined holds an EncodingTypes value, e.g. 2 selects the UTF8 item.
                    cmbEncoding.SelectedIndex = CInt(LoadAttrValue(XMLElem, "predefined"))
                End If
            End If
        Catch ex As Exception
            ErrorMessage(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the child's inner text, or an empty string when the child is missing or any
    ''' exception occurs, such as when parent is Nothing.
    ''' </summary>
    Private Function LoadItemData(ByVal parent As XmlElement, ByVal childName As String) As String
        Try
            If IsNothing(parent.Item(childName)) = False Then
                Return parent.Item(childName).InnerText
            End If
        Catch
        End Try
        Return String.Empty
    End Function
    ''' <summary>
    ''' Returns the attribute's value, or "" when the attribute is absent; if an exception is
    ''' swallowed the return variable is never assigned and Nothing is returned.
    ''' </summary>
    Function LoadAttrValue(ByVal elem As XmlElement, ByVal AttrName As String) As String
        Try
            If IsNothing(elem.Attributes(AttrName)) = False Then
                LoadAttrValue = elem.Attributes(AttrName).Value
            Else
                LoadAttrValue = ""
            End If
        Catch
        End Try
    End Function
#End Region

#Region "Menu"


    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Application.Exit()
    End Sub


    ''' <summary>
    ''' Walks each source list from its last index down, so RemoveAt does not shift items not yet
    ''' visited. Each checked table moves to lst_final with FillColumns, and each checked view moves
    ''' to lst_v_final with FillViewColumns. Items are therefore appended in reverse order: with A,
    ''' B, C where A and C are checked, lst_final receives C then A. An exception stops the pass
    ''' silently and leaves the items already moved.
    ''' </summary>
    Private Sub UpdateLists()
        Try

            Dim index As Integer = lst_tabelas.Items.Count() - 1
            Dim item As String
            Dim table As Core.Structure.Table
            While index >= 0
                item = CStr(lst_tabelas.Items(index))
                table = FindTableInfo(item)
                If table.Checked = True Then
                    lst_tabelas.Items.RemoveAt(index)
                    lst_final.Items.Add(item)
                    FillColumns(item)
                End If
                index -= 1
            End While

            index = lst_views.Items.Count() - 1
            While index >= 0
                item = CStr(lst_views.Items(index))
                table = FindViewInfo(item)
                If table.Checked = True Then
                    lst_views.Items.RemoveAt(index)
                    lst_v_final.Items.Add(item)
                    FillViewColumns(item)
                End If
                index -= 1
            End While

        Catch
        End Try
    End Sub
    Private Sub AboutAuthorToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutAuthorToolStripMenuItem.Click

        About.Show()
    End Sub

    Private Sub CheckForUpdatesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckForUpdatesToolStripMenuItem.Click
        CheckForUpdates()

    End Sub

    ''' <summary>
    ''' Shows the update panel and steps four status items (create request, get response, read body,
    ''' compare versions) from Waiting through Performing to Success. Refresh and DoEvents let each
    ''' stage paint while the UI thread blocks on the network. A failing stage stores its message
    ''' through ShowErrorMessage, writes its own label text, re-enables the close button and
    ''' returns.
    ''' </summary>
    Private Sub CheckForUpdates()
        Try
            flpanel.Visible = True
            ' The close button stays disabled until the check ends, whichever path it ends on.
            btnClosePanel.Enabled = False
            Dim MyVersion As String
            Dim MyStream As Stream
            Dim MyRequest As HttpWebRequest
            Dim MyWebResponse As HttpWebResponse
            Dim AvailableVersion As String = ""

            Application.DoEvents()
            lbl_check_update.ForeColor = Color.Red
            ' stat1 items 0 to 3 stand for the four stages in order.
            stat1.Items(0).Status = StatusLabel.StatusItem.CurrentStatus.Performing
            stat1.Items(1).Status = StatusLabel.StatusItem.CurrentStatus.Waiting
            stat1.Items(2).Status = StatusLabel.StatusItem.CurrentStatus.Waiting
            stat1.Items(3).Status = StatusLabel.StatusItem.CurrentStatus.Waiting
            flpanel.Refresh()

            Try
                Application.DoEvents()
                MyRequest = HttpWebRequest.Create(URL_CHECK_UPDATES)
                MyRequest.MaximumAutomaticRedirections = 4
                ' This limit is measured in kilobytes, so up to 4 KB of response headers are
                ' accepted.
                MyRequest.MaximumResponseHeadersLength = 4
                MyRequest.Credentials = CredentialCache.DefaultCredentials
            Catch ex As Exception
                ShowErrorMessage(ex.Message)
                lbl_check_update.Text = "Failed Connection to http://www.bririvo.example/ site. "
                btnClosePanel.Enabled = True
                Exit Sub
            End Try

            stat1.Items(0).Status = StatusLabel.StatusItem.CurrentStatus.Success
            stat1.Items(1).Status = StatusLabel.StatusItem.CurrentStatus.Performing
            stat1.Items(2).Status = StatusLabel.StatusItem.CurrentStatus.Waiting
            stat1.Items(3).Status = StatusLabel.StatusItem.CurrentStatus.Waiting
            flpanel.Refresh()

            Try
                Application.DoEvents()
                ' GetResponse blocks until the server answers; error status codes also throw here
                ' and are reported as a download failure.
                MyWebResponse = CType(MyRequest.GetResponse(), HttpWebResponse)
            Catch ex As Exception
                ShowErrorMessage(ex.Message)
                lbl_check_update.Text = "Downloading from http://www.bririvo.example/ failed. "
                btnClosePanel.Enabled = True
                Exit Sub
            End Try

            MyStream = MyWebResponse.GetResponseStream

            stat1.Items(0).Status = StatusLabel.StatusItem.CurrentStatus.Success
            stat1.Items(1).Status = StatusLabel.StatusItem.CurrentStatus.Success
            stat1.Items(2).Status = StatusLabel.StatusItem.CurrentStatus.Performing
            stat1.Items(3).Status = StatusLabel.StatusItem.CurrentStatus.Waiting
            flpanel.Refresh()

            Try
                Application.DoEvents()
                ' The whole body is decoded as UTF-8, and the response is closed on both the
                ' success and the failure path.
                Dim objReader As New StreamReader(MyStream, System.Text.Encoding.UTF8)
                AvailableVersion = objReader.ReadToEnd
                MyWebResponse.Close()
                objReader.Close()
            Catch ex As Exception
                MyWebResponse.Close()
                ShowErrorMessage(ex.Message)
                lbl_check_update.Text = "Receiving info failed."
                btnClosePanel.Enabled = True
                Exit Sub
            End Try

            stat1.Items(0).Status = StatusLabel.StatusItem.CurrentStatus.Success
            stat1.Items(1).Status = StatusLabel.StatusItem.CurrentStatus.Success
            stat1.Items(2).Status = StatusLabel.StatusItem.CurrentStatus.Success
            stat1.Items(3).Status = StatusLabel.StatusItem.CurrentStatus.Performing
            flpanel.Refresh()

            MyVersion = Functions.Version()

            ' An empty body skips the comparison, so the label is left blank and shown in green.
            If AvailableVersion <> "" Then
                If New System.Version(AvailableVersion.Trim) > New System.Version(MyVersion) Then
                    AvailableVersion = "There is a new version (" + AvailableVersion + ") " + Environment.NewLine + " available at http://www.bririvo.example/"
                Else : AvailableVersion = "Your version is the Up to Date"
                End If
            End If

            stat1.Items(0).Status = StatusLabel.StatusItem.CurrentStatus.Success
            stat1.Items(1).Status = StatusLabel.StatusItem.CurrentStatus.Success
            stat1.Items(2).Status = StatusLabel.StatusItem.CurrentStatus.Success
            stat1.Items(3).Status = StatusLabel.StatusItem.CurrentStatus.Success
            flpanel.Refresh()

            Try
                Application.DoEvents()
                lbl_check_update.Text = AvailableVersion
                lbl_check_update.ForeColor = Color.Green
            Catch ex As Exception
                ShowErrorMessage(ex.Message)
                lbl_check_update.Text = "Cannot check updates"
                btnClosePanel.Enabled = True
                Exit Sub
            End Try
        Catch
        End Try
        ' Reached after success or after the outer Catch; the stage failures return earlier and
        ' re-enable the button themselves.
        btnClosePanel.Enabled = True
    End Sub
    ''' <summary>
    ''' Keeps the exception text for Details_Clicked to show on demand, and reveals the Details link
    ''' and the lnkAlterMethod link, which opens the version-check page in a browser.
    ''' </summary>
    Private Sub ShowErrorMessage(ByVal ExceptionMessage As String)
        CheckUpdate_ExceptionErrorMessage = ExceptionMessage
        Details.Visible = True
        lnkAlterMethod.Visible = True
    End Sub

#End Region

#Region "Labels and Listboxes"

    Private Sub Details_Clicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Details.LinkClicked
        MessageBox.Show(Me.CheckUpdate_ExceptionErrorMessage, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.None)
    End Sub
    Private Sub lnkAlterMethod_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkAlterMethod.LinkClicked
        ' Sends the local Major.Minor.Revision string as the version query value.
        Process.Start("http://www.bririvo.example/check_version.php?version=" + Functions.Version())
    End Sub

    Private Sub btnClosePanel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClosePanel.Click
        flpanel.Visible = False
    End Sub
    ''' <summary>
    ''' Shared by the available and selected table lists, with sender telling which one was clicked;
    ''' the index test skips a click that leaves nothing selected.
    ''' </summary>
    Private Sub lst_tabelas_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lst_tabelas.Click, lst_final.Click
        Dim tmplistbox As ListBox
        tmplistbox = CType(sender, ListBox)
        Try
            If tmplistbox.SelectedIndex >= 0 Then
                lblTableName.Text = tmplistbox.SelectedItem.ToString
            End If
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Losing focus puts back the hint text in place of the last shown name.
    ''' </summary>
    Private Sub lst_tabelas_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lst_tabelas.LostFocus, lst_final.LostFocus
        setTableNameToolTipOriginal()
    End Sub
    Public Sub setTableNameToolTipOriginal()
        lblTableName.Text = "Click to see table fullname"
    End Sub

    ''' <summary>
    ''' Same behaviour as the table handler, for the two view lists and lblViewName.
    ''' </summary>
    Private Sub lst_views_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lst_views.Click, lst_v_final.Click
        Dim tmplistbox As ListBox
        tmplistbox = CType(sender, ListBox)
        Try
            If tmplistbox.SelectedIndex >= 0 Then
                lblViewName.Text = tmplistbox.SelectedItem.ToString
            End If
        Catch
        End Try
    End Sub
    Private Sub lst_views_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lst_views.LostFocus, lst_v_final.LostFocus
        setViewNameToolTipOriginal()
    End Sub
    Public Sub setViewNameToolTipOriginal()
        lblViewName.Text = "Click to see view fullname"
    End Sub
#End Region

#Region "Authentication"
    ''' <summary>
    ''' Takes one of three cases. With no title, the message alone is shown. With both a title and a
    ''' message, the title, a blank line and the bracketed message are shown, and the title is
    ''' passed to DisplayInfo. With only a title, the title is shown and passed to DisplayInfo. E.g.
    ''' ("timeout", "Connection failed") shows "Connection failed", a blank line and "[timeout]".
    ''' </summary>
    Private Sub InfoMessage(ByVal message As String, Optional ByVal messageTitle As String = "")
        If messageTitle.Equals(String.Empty) Then
            MessageBox.Show(message, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
        ElseIf message.Equals(String.Empty) = False Then
            MessageBox.Show(messageTitle + vbNewLine + vbNewLine + "[" + message + "]", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            DisplayInfo(messageTitle, False, False)
        Else
            MessageBox.Show(messageTitle, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            DisplayInfo(messageTitle, False, False)
        End If
    End Sub

    ''' <summary>
    ''' Follows the same three cases as InfoMessage with the error icon. The abort call in
    ''' LoadSettings passes its text as the message with an empty title, so it takes the first case
    ''' and nothing reaches DisplayInfo.
    ''' </summary>
    Private Sub ErrorMessage(ByVal message As String, Optional ByVal messageTitle As String = "")
        If messageTitle.Equals(String.Empty) Then
            MessageBox.Show(message, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf message.Equals(String.Empty) = False Then
            MessageBox.Show(messageTitle + vbNewLine + vbNewLine + "[" + message + "]", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            DisplayInfo(messageTitle, False, False)
        Else
            MessageBox.Show(messageTitle, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            DisplayInfo(messageTitle, False, False)
        End If
    End Sub

#End Region


    ''' <summary>
    ''' Returns the form to its state before a connection. It swaps the connect buttons, empties the
    ''' database picker, all four table and view lists and both column check lists, and disables the
    ''' dump controls. It also resets progress and timing, then re-enables the connection inputs.
    ''' </summary>
    Private Sub btn_disconnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_disconnect.Click
        btn_disconnect.Visible = False
        btn_connect.Visible = True
        cmb_db.Text = "Select a database ..."

        cmb_db.Items.Clear()
        cmb_db.Visible = False
        txtDBName.Text = String.Empty
        txtDBName.Visible = False
        _useDB_Txtbox = False
        lbl_database.Visible = False
        lst_tabelas.Items.Clear()
        lst_final.Items.Clear()
        lst_views.Items.Clear()
        lst_v_final.Items.Clear()
        chklist.Items.Clear()
        chklist_view.Items.Clear()

        gb_options.Enabled = False
        gb_process.Enabled = False
        gb_Setting.Enabled = False
        tabs.Enabled = False
        btn_execute.Enabled = False

        ' Resets to Minimum rather than a literal 0, since the bar's range is set elsewhere.
        prgBar.Value = prgBar.Minimum
        lbl_start.Visible = False
        lbl_start_time.Visible = False
        lbl_elapsed.Visible = False
        lbl_elapsed_time.Visible = False

        txt_datasource.Enabled = True
        cmb_auth_method.Enabled = True
        ' Credential fields are re-enabled only for SQL Server authentication.
        If cmb_auth_method.SelectedIndex = Dumper.Types.AuthenticationMethod.SQLServer Then
            txt_password.Enabled = True
            txt_user.Enabled = True
        End If
        txt_datasource.Focus()
        DisplayInfo("Successful disconnection to database", False, True)
    End Sub


    Private Sub CheckForUpdatesStartupToolStripMenuItem1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckForUpdatesStartupToolStripMenuItem1.Click
        ' Reads Checked after the click, so the stored setting matches the state the menu item
        ' shows at that moment.
        My.Settings.CheckForUpdate = CheckForUpdatesStartupToolStripMenuItem1.Checked
    End Sub

    Private Sub cmbEncoding_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEncoding.SelectedIndexChanged
        Dim combo As ComboBox = CType(sender, ComboBox)
        ' Only Other needs a typed name, so the box is shown for it; for any other choice it is
        ' hidden and emptied, which leaves GetCurrentEncoding no stale name.
        If combo.SelectedIndex = Dumper.Types.EncodingTypes.Other Then
            lblEncoding.Visible = True
            txtEncoding.Visible = True
        Else
            lblEncoding.Visible = False
            txtEncoding.Visible = False
            txtEncoding.Text = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Starts from Encoding.Default and keeps it when nothing is selected, for ANSIDefault, and for
    ''' Other with an empty name. ASCII, Unicode and UTF8 map to the matching .NET encodings. Other
    ''' passes the typed name to Encoding.GetEncoding, so "windows-1252" resolves, while an unknown
    ''' name throws to the caller.
    ''' </summary>
    Private Function GetCurrentEncoding() As System.Text.Encoding
        GetCurrentEncoding = System.Text.Encoding.Default
        If cmbEncoding.SelectedIndex >= 0 Then
            Select Case cmbEncoding.SelectedIndex
                Case Dumper.Types.EncodingTypes.ASCII : Return System.Text.Encoding.ASCII
                Case Dumper.Types.EncodingTypes.Unicode : Return System.Text.Encoding.Unicode
                Case Dumper.Types.EncodingTypes.UTF8 : Return System.Text.Encoding.UTF8
                Case Dumper.Types.EncodingTypes.Other
                    If txtEncoding.Text.Equals(String.Empty) = False Then
                        Return System.Text.Encoding.GetEncoding(txtEncoding.Text)
                    End If
            End Select
        End If
    End Function

End Class
End Namespace
