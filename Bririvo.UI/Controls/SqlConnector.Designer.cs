namespace Bririvo.UI.Controls
{
    partial class SqlConnector
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.sqlConnectorGroup = new System.Windows.Forms.GroupBox();
            this.btnDisconnect = new System.Windows.Forms.Button();
            this.dbSelector = new System.Windows.Forms.ComboBox();
            this.btnConnect = new System.Windows.Forms.Button();
            this.authMethod = new System.Windows.Forms.ComboBox();
            this.lbAuthMethod = new System.Windows.Forms.Label();
            this.lbPassword = new System.Windows.Forms.Label();
            this.lblServerName = new System.Windows.Forms.Label();
            this.lbLogin = new System.Windows.Forms.Label();
            this.lbDBName = new System.Windows.Forms.Label();
            this.password = new System.Windows.Forms.TextBox();
            this.serverName = new System.Windows.Forms.TextBox();
            this.login = new System.Windows.Forms.TextBox();
            this.sqlConnectorGroup.SuspendLayout();
            this.SuspendLayout();
            // 
            // sqlConnectorGroup
            // 
            this.sqlConnectorGroup.Controls.Add(this.btnDisconnect);
            this.sqlConnectorGroup.Controls.Add(this.dbSelector);
            this.sqlConnectorGroup.Controls.Add(this.btnConnect);
            this.sqlConnectorGroup.Controls.Add(this.authMethod);
            this.sqlConnectorGroup.Controls.Add(this.lbAuthMethod);
            this.sqlConnectorGroup.Controls.Add(this.lbPassword);
            this.sqlConnectorGroup.Controls.Add(this.lblServerName);
            this.sqlConnectorGroup.Controls.Add(this.lbLogin);
            this.sqlConnectorGroup.Controls.Add(this.lbDBName);
            this.sqlConnectorGroup.Controls.Add(this.password);
            this.sqlConnectorGroup.Controls.Add(this.serverName);
            this.sqlConnectorGroup.Controls.Add(this.login);
            this.sqlConnectorGroup.Location = new System.Drawing.Point(3, 3);
            this.sqlConnectorGroup.Name = "sqlConnectorGroup";
            this.sqlConnectorGroup.Size = new System.Drawing.Size(800, 67);
            this.sqlConnectorGroup.TabIndex = 5;
            this.sqlConnectorGroup.TabStop = false;
            this.sqlConnectorGroup.Text = "Connection";
            // 
            // btnDisconnect
            // 
            this.btnDisconnect.AutoSize = true;
            this.btnDisconnect.Location = new System.Drawing.Point(515, 36);
            this.btnDisconnect.Name = "btnDisconnect";
            this.btnDisconnect.Size = new System.Drawing.Size(75, 23);
            this.btnDisconnect.TabIndex = 17;
            this.btnDisconnect.Text = "Disconnect";
            this.btnDisconnect.UseVisualStyleBackColor = true;
            this.btnDisconnect.Visible = false;
            this.btnDisconnect.Click += new System.EventHandler(this.BtnDisconnect_Click);
            // 
            // dbSelector
            // 
            this.dbSelector.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.dbSelector.FormattingEnabled = true;
            this.dbSelector.Location = new System.Drawing.Point(596, 13);
            this.dbSelector.Name = "dbSelector";
            this.dbSelector.Size = new System.Drawing.Size(198, 21);
            this.dbSelector.TabIndex = 14;
            this.dbSelector.Visible = false;
            this.dbSelector.SelectedIndexChanged += new System.EventHandler(this.DbSelector_SelectedIndexChanged);
            // 
            // btnConnect
            // 
            this.btnConnect.AutoSize = true;
            this.btnConnect.Location = new System.Drawing.Point(515, 36);
            this.btnConnect.Name = "btnConnect";
            this.btnConnect.Size = new System.Drawing.Size(75, 23);
            this.btnConnect.TabIndex = 11;
            this.btnConnect.Text = "Connect";
            this.btnConnect.UseVisualStyleBackColor = true;
            this.btnConnect.Click += new System.EventHandler(this.BtnConnect_Click);
            // 
            // authMethod
            // 
            this.authMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.authMethod.FormattingEnabled = true;
            this.authMethod.Location = new System.Drawing.Point(87, 14);
            this.authMethod.Name = "authMethod";
            this.authMethod.Size = new System.Drawing.Size(187, 21);
            this.authMethod.TabIndex = 13;
            this.authMethod.SelectedIndexChanged += new System.EventHandler(this.AuthMethod_SelectedIndexChanged);
            // 
            // lbAuthMethod
            // 
            this.lbAuthMethod.AutoSize = true;
            this.lbAuthMethod.Location = new System.Drawing.Point(10, 18);
            this.lbAuthMethod.Name = "lbAuthMethod";
            this.lbAuthMethod.Size = new System.Drawing.Size(75, 13);
            this.lbAuthMethod.TabIndex = 12;
            this.lbAuthMethod.Text = "Authentication";
            // 
            // lbPassword
            // 
            this.lbPassword.AutoSize = true;
            this.lbPassword.Location = new System.Drawing.Point(291, 42);
            this.lbPassword.Name = "lbPassword";
            this.lbPassword.Size = new System.Drawing.Size(53, 13);
            this.lbPassword.TabIndex = 10;
            this.lbPassword.Text = "Password";
            // 
            // lblServerName
            // 
            this.lblServerName.AutoSize = true;
            this.lblServerName.Location = new System.Drawing.Point(10, 42);
            this.lblServerName.Name = "lblServerName";
            this.lblServerName.Size = new System.Drawing.Size(69, 13);
            this.lblServerName.TabIndex = 3;
            this.lblServerName.Text = "Server Name";
            // 
            // lbLogin
            // 
            this.lbLogin.AutoSize = true;
            this.lbLogin.Location = new System.Drawing.Point(291, 17);
            this.lbLogin.Name = "lbLogin";
            this.lbLogin.Size = new System.Drawing.Size(33, 13);
            this.lbLogin.TabIndex = 9;
            this.lbLogin.Text = "Login";
            // 
            // lbDBName
            // 
            this.lbDBName.Location = new System.Drawing.Point(515, 16);
            this.lbDBName.Name = "lbDBName";
            this.lbDBName.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.lbDBName.Size = new System.Drawing.Size(75, 13);
            this.lbDBName.TabIndex = 4;
            this.lbDBName.Text = "Database";
            this.lbDBName.Visible = false;
            // 
            // password
            // 
            this.password.Location = new System.Drawing.Point(345, 39);
            this.password.Name = "password";
            this.password.PasswordChar = '*';
            this.password.Size = new System.Drawing.Size(152, 20);
            this.password.TabIndex = 8;
            // 
            // serverName
            // 
            this.serverName.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest;
            this.serverName.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource;
            this.serverName.Location = new System.Drawing.Point(87, 39);
            this.serverName.Name = "serverName";
            this.serverName.Size = new System.Drawing.Size(187, 20);
            this.serverName.TabIndex = 5;
            // 
            // login
            // 
            this.login.Location = new System.Drawing.Point(345, 14);
            this.login.Name = "login";
            this.login.Size = new System.Drawing.Size(152, 20);
            this.login.TabIndex = 7;
            // 
            // SqlConnector
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.sqlConnectorGroup);
            this.Name = "SqlConnector";
            this.Size = new System.Drawing.Size(816, 76);
            this.sqlConnectorGroup.ResumeLayout(false);
            this.sqlConnectorGroup.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        internal System.Windows.Forms.GroupBox sqlConnectorGroup;
        internal System.Windows.Forms.Button btnDisconnect;
        internal System.Windows.Forms.ComboBox dbSelector;
        internal System.Windows.Forms.ComboBox authMethod;
        internal System.Windows.Forms.Label lbAuthMethod;
        internal System.Windows.Forms.Button btnConnect;
        internal System.Windows.Forms.Label lbPassword;
        internal System.Windows.Forms.Label lblServerName;
        internal System.Windows.Forms.Label lbLogin;
        internal System.Windows.Forms.Label lbDBName;
        internal System.Windows.Forms.TextBox password;
        internal System.Windows.Forms.TextBox serverName;
        internal System.Windows.Forms.TextBox login;
    }
}
