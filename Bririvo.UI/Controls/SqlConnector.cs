using System;
using System.Windows.Forms;
using Bririvo.Core;
using Bririvo.Core.Sql;
using Bririvo.UI.Properties;
using Format = Bririvo.Utilities.Format;
using AuthenticationMethod = Bririvo.Core.Types.AuthenticationMethod;
using System.Collections.Specialized;

namespace Bririvo.UI.Controls
{
    public partial class SqlConnector : BaseUserControl
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public SqlConnector()
        {
            this.InitializeComponent();

            // Initialize the form labels
            this.InitializeLabels();

            // Set list of cached server names to autocomplete from
            this.serverName.AutoCompleteCustomSource = this.GetServerNameCustomSource();
        }
        
        /// <summary>
        /// Get or set the authentication method
        /// </summary>
        public string AuthenticationMethod
        {
            get
            {
                string returnValue = string.Empty;

                // The indexes follow the item order in InitializeLabels. The getter returns fixed
                // English names whatever the localized item text is, and returns empty when
                // nothing is selected.
                if (this.authMethod.SelectedIndex == (int)Types.AuthenticationMethod.SQLServer)
                {
                    returnValue = Types.AuthenticationMethodDescription.SQLServer;
                }
                else if (this.authMethod.SelectedIndex == (int)Types.AuthenticationMethod.Windows)
                {
                    returnValue = Types.AuthenticationMethodDescription.Windows;
                }

                return returnValue;
            }
            // On a DropDownList the text only selects an item whose text matches, so this must be
            // the localized item text.
            set { this.authMethod.Text = value; }
        }
        
        /// <summary>
        /// Get or set the server name
        /// </summary>
        public string ServerName
        {
            get { return this.serverName.Text; }
            set { this.serverName.Text = value; }
        }
        
        /// <summary>
        /// Get or set the access credentials. Login.
        /// </summary>
        public string Login
        {
            get { return this.login.Text; }
            set { this.login.Text = value; }
        }
        
        /// <summary>
        /// Get or set the access credentials. Password.
        /// </summary>
        public string Password
        {
            get { return this.password.Text; }
            set { this.password.Text = value; }
        }
        
        /// <summary>
        /// Get or set the name of the database on the server
        /// </summary>
        public string DatabaseName
        {
            get { return Format.ToString(this.dbSelector.SelectedValue); }
            set { this.dbSelector.SelectedValue = value; }
        }

        /// <summary>
        /// The event that will fire when the Database list is changed/selected
        /// </summary>
        public EventHandler OnDatabaseChange { get; set; }

        /// <summary>
        /// The event that will fire when the Disconnect button is clicked
        /// </summary>
        public EventHandler OnDisconnect { get; set; }

        /// <summary>
        /// Delete of the cached servers used to pre-populate the serverName textbox
        /// </summary>
        /// <param name="forceReload">Whether or not to reload the serverName AutoCompleteCustomSource
        ///                           with the new collection</param>
        public void ClearCachedServers(bool forceReload)
        {
            if (Settings.Default.CachedServers != null)
            {
                Settings.Default.CachedServers.Clear();
                Settings.Default.Save();
            }

            if (forceReload)
            {
                // The autocomplete list is a separate collection built from the settings. Without
                // a rebuild it keeps offering the cleared servers. Servers added by
                // AddServerToCache also appear only after a rebuild.
                this.serverName.AutoCompleteCustomSource = this.GetServerNameCustomSource();
            }
        }
        #region InitializeLabels: Setting Labels

        /// <summary>
        /// Initializes all the text labels on the form
        /// </summary>
        public void InitializeLabels()
        {
            // This is really just for i18n.
            this.sqlConnectorGroup.Text = Language.sqlConnectorGroup;
            this.btnDisconnect.Text = Language.btnDisconnect;
            this.btnConnect.Text = Language.btnConnect;
            this.lbAuthMethod.Text = Language.lbAuthMethod;
            this.lbPassword.Text = Language.lbPassword;
            this.lblServerName.Text = Language.lblServerName;
            this.lbLogin.Text = Language.lbLogin;
            this.lbDBName.Text = Language.lbDBName;

            this.authMethod.Items.Clear();
            this.authMethod.Items.Add(Language.AuthMethod_SQLServer);
            // Index 0 is selected while it is the only item. This raises
            // AuthMethod_SelectedIndexChanged, which enables the login and password fields.
            this.authMethod.SelectedIndex = 0;
            this.authMethod.Items.Add(Language.AuthMethod_Windows);
        }
        #endregion

        public void SetConnectionValues(AuthenticationMethod authMethod,
                                        string serverName,
                                        string login,
                                        string password,
                                        string databaseName)
        {
            // The enum value is used directly as the item index, so AuthenticationMethod must keep
            // the order added in InitializeLabels: 0 for SQL Server and 1 for Windows.
            this.authMethod.SelectedIndex = (int) authMethod;
            this.serverName.Text = serverName;
            this.login.Text = login;
            this.password.Text = password;

            // Connect.GetAllDatabases takes no server arguments, so the server connection is made
            // before the list is filled.
            Connect.ToServer(authMethod,
                             this.serverName.Text,
                             this.login.Text,
                             this.password.Text);

            this.FillDatabaseComboBox();
            this.lbDBName.Visible = true;
            // This must run after FillDatabaseComboBox, because SelectedValue can only match once
            // the DataSource and ValueMember are set.
            this.dbSelector.SelectedValue = databaseName;

            this.btnConnect.Visible = false;
            this.btnDisconnect.Visible = true;
        }

        /// <summary>
        /// Wrapper to manage polulating the database dropdown. Defaults will be derived from the existing
        /// credentials.
        /// </summary>
        private void FillDatabaseComboBox()
        {
            // Fill the combo box with 'default' values
            this.FillDatabaseComboBox(false);
        }

        /// <summary>
        /// Specific method for adding database information to the combo box. Defaults will be derived from the
        /// existing credentials.
        /// </summary>
        private void FillDatabaseComboBox(bool emptyComboBox)
        {
            BindingSource databaseCollection = new BindingSource();

            if (!emptyComboBox)
            {
                // Get all the database names to fill the DB dropdown
                System.Data.DataSet databaseNames = Connect.GetAllDatabases();
                // The placeholder row goes in at index 0, so binding selects it first and no
                // database is opened until the user picks one. Only "dbname" is filled on this
                // row.
                System.Data.DataRow extraDbSelectorRow = databaseNames.Tables[0].NewRow();
                extraDbSelectorRow["dbname"] = Language.ComboBoxDefault;

                System.Data.DataView view = databaseNames.Tables[0].DefaultView;
                // The row is inserted into the underlying table, not just the view, so it is also
                // part of the DataSet returned by Connect.GetAllDatabases.
                view.Table.Rows.InsertAt(extraDbSelectorRow, 0);
                databaseCollection.DataSource = view;
                this.dbSelector.Visible = true;
            }
            else
            {
                databaseCollection.DataSource = null;
                // Hiding the selector is the state flag for BtnConnect_Click. Hidden means the
                // next click connects to the server and lists its databases.
                this.dbSelector.Visible = false;
            }

            // DataSource is assigned before DisplayMember and ValueMember. Between these lines
            // SelectedValue is a DataRowView, not a name.
            this.dbSelector.DataSource = databaseCollection;
            this.dbSelector.DisplayMember = "dbname";
            this.dbSelector.ValueMember = "dbname";
        }

        #region Event Handler Methods
        /// <summary>
        /// Ensures proper login enable/disable state
        /// </summary>
        /// <param name="sender">ComboBox auth method</param>
        private void AuthMethod_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (this.authMethod.SelectedIndex == (int)Types.AuthenticationMethod.Windows)
            {
                this.login.Enabled = false;
                this.login.Text = string.Empty;
                this.password.Enabled = false;
                this.password.Text = string.Empty;
                return;
            }

                // Presumably SQL Server Authentication

                this.login.Enabled = true;
                this.password.Enabled = true;

        }

        /// <summary>
        /// Toggle the form to make user pick a database from the server listing
        /// </summary>
        /// <param name="sender">Connect button</param>
        private void BtnConnect_Click(object sender, EventArgs e)
        {
            this.EnableMessaging = true;

            this.AddServerToCache(this.serverName.Text);

            // Connection flow can happen serially if a database selector isn't in play
            if (!this.dbSelector.Visible)
            {
                // This connect is sql server generally, but could be updated to oracle. 
                // Would require dependency harvester custome connect strings.
                this.SendMessage(Language.strTryConnect);
                try
                {
                    Connect.ToServer(
                        (AuthenticationMethod)this.authMethod.SelectedIndex,
                        this.serverName.Text,
                        this.login.Text,
                        this.password.Text);
                }
                catch (Exception ex)
                {
                    // Any failure to reach the server is reported and the fields stay editable, so
                    // the user can try again.
                    this.SendErrorMessage(1L, ex.Message);
                    return;
                }

                // Get all db names        
                this.SendMessage(Language.strLoadingDBs);

                // This is the call that will fail if the sql server does not accept the credentials supplied.
                // It's a poor use of exceptions... no?
                try
                {
                    // If listing the databases throws, dbSelector stays hidden and the fields stay
                    // enabled, so the next click retries the server connection.
                    this.FillDatabaseComboBox(); // This is kind of shitty sharing this between the other
                    // event, but it's too difficult to eliminate with .net UI out of box
                    this.lbDBName.Visible = true;
                }
                catch (ApplicationException ex)
                {
                    this.SendErrorMessage(1L, ex.Message);
                    return;
                }

                // Start a new message batch to burndown first batch of connection and load db information
                this.StopMessaging();
            }
            else
            {
                this.SendMessage(Language.strConnectingDB);

                try
                {
                    Connect.ToDatabase(
                        (AuthenticationMethod)this.authMethod.SelectedIndex,
                        this.serverName.Text, this.login.Text, this.password.Text,
                        this.dbSelector.SelectedValue.ToString());
                }
                catch (ApplicationException ex)
                {
                    this.SendErrorMessage(1L, ex.Message);
                    return;
                }
            }

            // The connection fields stay locked until BtnDisconnect_Click re-enables them.
            this.btnConnect.Visible = false;
            this.btnDisconnect.Visible = true;

            // Disable a whole bunch of controls, they double-clicked or something... 
            this.authMethod.Enabled = false;
            this.serverName.Enabled = false;
            this.login.Enabled = false;
            this.password.Enabled = false;
        }

        /// <summary>
        /// Disconnect from the database
        /// </summary>
        /// <param name="sender">The Disconnect button</param>
        private void BtnDisconnect_Click(object sender, EventArgs e)
        {
            // No need for another message grouping with this manual view
            this.EnableMessaging = true;
            try
            {
                this.SendMessage(Language.strDisconnecting);
                Connect.Disconnect();

                // The host is notified before the UI is reset. If disconnecting throws an
                // ApplicationException, the control stays in its connected state.
                if (this.OnDisconnect != null)
                {
                    // EventArgs is always null here, so handlers must not read it.
                    this.OnDisconnect(this, null);
                }
            }
            catch (ApplicationException ex)
            {
                this.SendErrorMessage(1L, ex.Message);
                return;
            }

            this.btnConnect.Visible = true;
            this.btnDisconnect.Visible = false;
            this.lbDBName.Visible = false;

            // Reset the DBSelector
            this.FillDatabaseComboBox(true);

            // Then re-enable all the conneciton fields again
            this.authMethod.Enabled = true;
            this.serverName.Enabled = true;
            this.login.Enabled = true;
            this.password.Enabled = true;
            this.StopMessaging();
        }

        /// <summary>
        /// Wrapper to execute custom event bound to this widget from the container
        /// </summary>
        /// <param name="sender">The database selector dropdown (ComboBox)</param>
        private void DbSelector_SelectedIndexChanged(object sender, EventArgs e)
        {
            this.EnableMessaging = true;
            this.SendMessage(Language.strReadingFromDB);

            // Queries performed in here are prone to cancelation from a new selection event
            ComboBox selector = sender as ComboBox;
            // The selector stays disabled while the host handler runs, so no new selection can
            // start during the read.
            selector.Enabled = false;
            // The is-string test skips the binding passes in FillDatabaseComboBox: setting
            // DataSource raises this event before ValueMember is set, when SelectedValue is still
            // a DataRowView. The placeholder text is skipped as well.
            if (this.OnDatabaseChange != null
                && selector.SelectedValue is string
                && selector.SelectedValue.ToString() != Language.ComboBoxDefault)
            {
                // Attempt to load db dependency information from sql server
                this.OnDatabaseChange(selector.SelectedValue, e);
            }
            selector.Enabled = true;
            this.StopMessaging();
        }
        #endregion

        /// <summary>
        /// Add a server to the autocomplete list and caches it for future use
        /// </summary>
        /// <param name="serverName">URL of the server to connect to.</param>
        private void AddServerToCache(string serverName)
        {
            if (Settings.Default.CachedServers == null)
            {
                // A user setting with no default value is null until something is first stored.
                Settings.Default.CachedServers = (new StringCollection());
            }

            // StringCollection.Contains compares exactly, so names that differ only in case are
            // cached separately. Settings are saved only when a name is added.
            if (!Settings.Default.CachedServers.Contains(this.serverName.Text))
            {
                Settings.Default.CachedServers.Add(this.serverName.Text);
                Settings.Default.Save();
            }
        }

        /// <summary>
        /// Create a collection populated with cached server URLs (used for autocomplete)
        /// A return value of null indicates there were no cached servers.
        /// </summary>
        private AutoCompleteStringCollection GetServerNameCustomSource()
        {
            // This will return null if there are no servers
            AutoCompleteStringCollection value = null;

            // Null is returned when there are no cached servers, not an empty collection.
            if (Settings.Default.CachedServers != null
                && Settings.Default.CachedServers.Count > 0)
            {
                value = new AutoCompleteStringCollection();

                for (int i=0; i < Settings.Default.CachedServers.Count; i++)
                {
                    value.Add(Settings.Default.CachedServers[i]);
                }
            }

            return value;
        }
    }
}
