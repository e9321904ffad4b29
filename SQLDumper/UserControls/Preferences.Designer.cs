namespace SQLDumper.UserControls
{
    partial class Preferences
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

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.btnSave = new System.Windows.Forms.Button();
            this.configOp = new SQLDumper.UI.Controls.ConfigOptions();
            this.dumpingScriptingOptions1 = new SQLDumper.UI.Controls.DumpingScriptingOptions();
            this.btnCancel = new System.Windows.Forms.Button();
            this.lbTitle = new System.Windows.Forms.Label();
            this.dumpingOptions1 = new SQLDumper.UI.Controls.DumpingOptions();
            this.chkUpdatesAtStartup = new System.Windows.Forms.CheckBox();
            this.btnSetDefaultPrefs = new System.Windows.Forms.Button();
            this.btnResetAutoComplete = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // btnSave
            // 
            this.btnSave.Location = new System.Drawing.Point(4, 360);
            this.btnSave.Name = "btnSave";
            this.btnSave.Size = new System.Drawing.Size(75, 23);
            this.btnSave.TabIndex = 0;
            this.btnSave.Text = "Save";
            this.btnSave.UseVisualStyleBackColor = true;
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            // 
            // configOp
            // 
            this.configOp.EnableAcceleratorVersion = true;
            this.configOp.EnableProgressStatus = false;
            this.configOp.FlushBufferFrequency = 750L;
            this.configOp.Location = new System.Drawing.Point(0, 53);
            this.configOp.Name = "configOp";
            this.configOp.Size = new System.Drawing.Size(806, 91);
            this.configOp.TabIndex = 1;
            // 
            // dumpingScriptingOptions1
            // 
            this.dumpingScriptingOptions1.AlwaysInsertBrackets = false;
            this.dumpingScriptingOptions1.AlwaysInsertColumnName = false;
            this.dumpingScriptingOptions1.ExecutingBehaviour = SQLDumper.Templates.ScriptingOptionsDef.ScriptingBehaviour.AddAllRecords;
            this.dumpingScriptingOptions1.HeaderIncludesExecutionDate = true;
            this.dumpingScriptingOptions1.IgnoreTimeInDateTime = false;
            this.dumpingScriptingOptions1.Location = new System.Drawing.Point(1, 96);
            this.dumpingScriptingOptions1.MaxFileSize = 50;
            this.dumpingScriptingOptions1.Name = "dumpingScriptingOptions1";
            this.dumpingScriptingOptions1.OneFileByTable = false;
            this.dumpingScriptingOptions1.SetGOEachNStatements = 1000;
            this.dumpingScriptingOptions1.SetIdentityOnOff = false;
            this.dumpingScriptingOptions1.SetNoCountOnOption = false;
            this.dumpingScriptingOptions1.Size = new System.Drawing.Size(808, 137);
            this.dumpingScriptingOptions1.SortTable = true;
            this.dumpingScriptingOptions1.TabIndex = 2;
            // 
            // btnCancel
            // 
            this.btnCancel.Location = new System.Drawing.Point(85, 360);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 3;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // lbTitle
            // 
            this.lbTitle.BackColor = System.Drawing.SystemColors.ActiveCaption;
            this.lbTitle.Font = new System.Drawing.Font("Arial", 15F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbTitle.ForeColor = System.Drawing.SystemColors.ActiveCaptionText;
            this.lbTitle.Location = new System.Drawing.Point(0, 0);
            this.lbTitle.Name = "lbTitle";
            this.lbTitle.Size = new System.Drawing.Size(809, 27);
            this.lbTitle.TabIndex = 4;
            this.lbTitle.Text = "Preferences";
            this.lbTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // dumpingOptions1
            // 
            this.dumpingOptions1.CustomOutputFileName = false;
            this.dumpingOptions1.Encoding = "";
            this.dumpingOptions1.Location = new System.Drawing.Point(1, 229);
            this.dumpingOptions1.Name = "dumpingOptions1";
            this.dumpingOptions1.OutputDirPath = "";
            this.dumpingOptions1.OutputFileName = "";
            this.dumpingOptions1.PredefinedEncoding = Bririvo.Core.Types.EncodingTypes.ANSIDefault;
            this.dumpingOptions1.Size = new System.Drawing.Size(802, 97);
            this.dumpingOptions1.TabIndex = 5;
            // 
            // chkUpdatesAtStartup
            // 
            this.chkUpdatesAtStartup.AutoSize = true;
            this.chkUpdatesAtStartup.Location = new System.Drawing.Point(6, 332);
            this.chkUpdatesAtStartup.Name = "chkUpdatesAtStartup";
            this.chkUpdatesAtStartup.Size = new System.Drawing.Size(162, 17);
            this.chkUpdatesAtStartup.TabIndex = 7;
            this.chkUpdatesAtStartup.Text = "Check for Updates at startup";
            this.chkUpdatesAtStartup.UseVisualStyleBackColor = true;
            // 
            // btnSetDefaultPrefs
            // 
            this.btnSetDefaultPrefs.AutoSize = true;
            this.btnSetDefaultPrefs.Location = new System.Drawing.Point(667, 30);
            this.btnSetDefaultPrefs.Name = "btnSetDefaultPrefs";
            this.btnSetDefaultPrefs.Size = new System.Drawing.Size(136, 23);
            this.btnSetDefaultPrefs.TabIndex = 8;
            this.btnSetDefaultPrefs.Text = "Set Default Preferences";
            this.btnSetDefaultPrefs.UseVisualStyleBackColor = true;
            this.btnSetDefaultPrefs.Click += new System.EventHandler(this.btnSetDefaultPrefs_Click);
            // 
            // btnResetAutoComplete
            // 
            this.btnResetAutoComplete.AutoSize = true;
            this.btnResetAutoComplete.Location = new System.Drawing.Point(506, 30);
            this.btnResetAutoComplete.Name = "btnResetAutoComplete";
            this.btnResetAutoComplete.Size = new System.Drawing.Size(155, 23);
            this.btnResetAutoComplete.TabIndex = 9;
            this.btnResetAutoComplete.Text = "Reset Cached Server Names";
            this.btnResetAutoComplete.UseVisualStyleBackColor = true;
            this.btnResetAutoComplete.Click += new System.EventHandler(this.btnResetAutoComplete_Click);
            // 
            // Preferences
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.Controls.Add(this.btnResetAutoComplete);
            this.Controls.Add(this.btnSetDefaultPrefs);
            this.Controls.Add(this.chkUpdatesAtStartup);
            this.Controls.Add(this.dumpingOptions1);
            this.Controls.Add(this.lbTitle);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.dumpingScriptingOptions1);
            this.Controls.Add(this.configOp);
            this.Controls.Add(this.btnSave);
            this.Name = "Preferences";
            this.Size = new System.Drawing.Size(809, 398);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Button btnSave;
        private SQLDumper.UI.Controls.ConfigOptions configOp;
        private SQLDumper.UI.Controls.DumpingScriptingOptions dumpingScriptingOptions1;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Label lbTitle;
        private SQLDumper.UI.Controls.DumpingOptions dumpingOptions1;
        private System.Windows.Forms.CheckBox chkUpdatesAtStartup;
        private System.Windows.Forms.Button btnSetDefaultPrefs;
        private System.Windows.Forms.Button btnResetAutoComplete;
    }
}
