/*
 * Collects the output settings for a dump: an optional custom file name, a destination folder and
 * an encoding. The public properties read and write the child controls directly, so the values
 * live in the controls and are not cached. InitializeLabels fills the encoding list, and the
 * PredefinedEncoding cast depends on that list's order. Choosing the last "other" entry reveals a
 * free-text encoding box. Checking the file-name box enables the name field. The folder is set
 * only through the browse dialog or the OutputDirPath setter, because its text box is disabled.
 */
using System;
using System.Windows.Forms;

using static Bririvo.Core.Types;
using SQLDumper.UI.Resources;

namespace SQLDumper.UI.Controls
{
	/// <summary>
	/// Plain UserControl that only exposes settings; it performs no dump itself.
	/// </summary>
	public class DumpingOptions : UserControl
    {
        private System.ComponentModel.IContainer components;
        internal System.Windows.Forms.GroupBox gb_Setting;
        internal System.Windows.Forms.Label lbCustomEncoding;
        internal System.Windows.Forms.ComboBox cmbEncoding;
        internal System.Windows.Forms.TextBox txtCustomEncoding;
        internal System.Windows.Forms.Label lbEncoding;
        internal System.Windows.Forms.Label lbl_warning_sql_extension;
        internal System.Windows.Forms.CheckBox chkCustomizeFileName;
        internal System.Windows.Forms.Button btn_browse;
        internal System.Windows.Forms.TextBox txtOutputDir;
        internal System.Windows.Forms.TextBox txtOutputFilename;
        internal System.Windows.Forms.Label lblDestinationFolder;
        private System.Windows.Forms.FolderBrowserDialog destinationFolderBrowserDialog;

        /// <summary>
        /// On the first call, the encoding list has no selection, so InitializeLabels selects index
        /// 0. That raises SelectedIndexChanged, which hides the custom-encoding controls.
        /// </summary>
        public DumpingOptions()
        {
			InitializeComponent();
            InitializeLabels();
        }

        /// <summary>
        /// The setter raises CheckedChanged only when the value changes, and that handler clears
        /// the file name. Set this flag before OutputFileName, or the name is wiped.
        /// </summary>
        public bool CustomOutputFileName
        {
            get { return this.chkCustomizeFileName.Checked; }
            set { this.chkCustomizeFileName.Checked = value; }
        }

        /// <summary>
        /// Returns the typed text as it is, with no validation or extension handling.
        /// </summary>
        public string OutputFileName
        {
            get { return this.txtOutputFilename.Text; }
            set { this.txtOutputFilename.Text = value; }
        }

        /// <summary>
        /// The text box is disabled, so the user can change this only through Btn_browse_Click.
        /// </summary>
        public string OutputDirPath
        {
            get { return this.txtOutputDir.Text; }
            set { this.txtOutputDir.Text = value; }
        }

        /// <summary>
        /// Holds the free-text encoding name. It is non-empty only while the "other" entry is
        /// selected.
        /// </summary>
        public string Encoding
        {
            get { return this.txtCustomEncoding.Text; }
            set { this.txtCustomEncoding.Text = value; }
        }

        public EncodingTypes PredefinedEncoding
        {
            // This cast relies on the item order set in InitializeLabels (0 default, 1 Unicode, 2
            // UTF-8, 3 ASCII, 4 other) matching the enum's underlying values. A setter value
            // outside 0–4 makes the ComboBox throw.
            get { return (EncodingTypes) this.cmbEncoding.SelectedIndex; }
            set { this.cmbEncoding.SelectedIndex = (int) value; }
        }
        
        /// <summary>
        /// Reapplies the localized texts and rebuilds the encoding list while keeping the selected
        /// index.
        /// </summary>
        public void InitializeLabels()
        {
            this.gb_Setting.Text = Language.DumpOptions_groupBox;
            this.lbCustomEncoding.Text = Language.DumpOptions_lbCustomEncoding;
            this.lbEncoding.Text = Language.DumpOptions_lbEncoding;
            this.lbl_warning_sql_extension.Text = Language.DumpOptions_lbl_warning_sql_extension;
            this.chkCustomizeFileName.Text = Language.DumpOptions_chkCustomizeFileName;
            this.btn_browse.Text = Language.DumpOptions_btn_browse;
            this.lblDestinationFolder.Text = Language.DumpOptions_lblDestinationFolder;

            // Clearing the items drops the selection, so the index is saved first to keep the
            // user's choice when the labels are reapplied. A missing selection (-1) falls back to
            // 0, the default entry.
            int EncodingIndex = Math.Max(cmbEncoding.SelectedIndex, 0);
            cmbEncoding.Items.Clear();
            cmbEncoding.Items.Add(Language.DumpOptions_DefaultEncoding);
            cmbEncoding.Items.Add("Unicode");
            cmbEncoding.Items.Add("UTF-8");
            cmbEncoding.Items.Add("ASCII");
            cmbEncoding.Items.Add(Language.DumpOptions_OtherEncoding);
            cmbEncoding.SelectedIndex = EncodingIndex;
        }

        /// <summary>
        /// Example: checking the box turns the field from disabled to enabled and empties it;
        /// unchecking disables it and empties it again.
        /// </summary>
        private void ChkCustomizeFileName_CheckedChanged(object sender, EventArgs e)
        {
			// This toggles instead of reading Checked. It stays in step only because the box
			// starts unchecked and the text box starts disabled. Every toggle also discards any
			// typed name.
			this.txtOutputFilename.Enabled = !this.txtOutputFilename.Enabled;
			this.txtOutputFilename.Text = string.Empty;
        }

        private void Btn_browse_Click(object sender, EventArgs e)
        {
            // A fresh dialog is created per click and disposed at the end of this handler.
            FolderBrowserDialog dlg = new FolderBrowserDialog();

            if (!String.IsNullOrEmpty(this.txtOutputDir.Text))
            {
                // Exactly one trailing backslash is removed before the path is handed to the
                // dialog, e.g. "C:\Dumps\" becomes "C:\Dumps".
                if (this.txtOutputDir.Text.EndsWith(@"\"))
                {
                    dlg.SelectedPath = this.txtOutputDir.Text.Substring( 0 , this.txtOutputDir.Text.Length - 1 );
                }
                else
                {
                    dlg.SelectedPath = this.txtOutputDir.Text;
                }
            }

            dlg.Description = Language.DumpOptions_SelectFolder;
            // Only existing folders can be picked. Cancelling leaves the current path untouched.
            dlg.ShowNewFolderButton = false;
            if (dlg.ShowDialog() == DialogResult.OK)
            {
                this.txtOutputDir.Text = dlg.SelectedPath;
            }

            dlg.Dispose();
        }

        /// <summary>
        /// Shows the custom-encoding box only for the last, "other" entry.
        /// </summary>
        private void CmbEncoding_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The match is on the localized text, so it holds only while the item text equals the
            // current Language string.
            if (cmbEncoding.SelectedItem.Equals(Language.DumpOptions_OtherEncoding))
            {
                this.lbCustomEncoding.Visible = true;
                this.txtCustomEncoding.Visible = true;
            }
            else
            {
                this.lbCustomEncoding.Visible = false;
                this.txtCustomEncoding.Visible = false;
                // The text is cleared when leaving "other", so Encoding reads empty for every
                // predefined choice.
                this.txtCustomEncoding.Text = string.Empty;
            }
        }

        /// <summary>
        /// Disposes the designer container, then the base control.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Lays out the settings group. Both path text boxes start disabled, and the
        /// custom-encoding label and box start hidden.
        /// </summary>
        private void InitializeComponent()
        {
            this.gb_Setting = new System.Windows.Forms.GroupBox();
            this.lbCustomEncoding = new System.Windows.Forms.Label();
            this.cmbEncoding = new System.Windows.Forms.ComboBox();
            this.txtCustomEncoding = new System.Windows.Forms.TextBox();
            this.lbEncoding = new System.Windows.Forms.Label();
            this.lbl_warning_sql_extension = new System.Windows.Forms.Label();
            this.chkCustomizeFileName = new System.Windows.Forms.CheckBox();
            this.btn_browse = new System.Windows.Forms.Button();
            this.txtOutputDir = new System.Windows.Forms.TextBox();
            this.txtOutputFilename = new System.Windows.Forms.TextBox();
            this.lblDestinationFolder = new System.Windows.Forms.Label();
            this.destinationFolderBrowserDialog = new System.Windows.Forms.FolderBrowserDialog();
            this.gb_Setting.SuspendLayout();
            this.SuspendLayout();
            // 
            // gb_Setting
            // 
            this.gb_Setting.Controls.Add(this.lbCustomEncoding);
            this.gb_Setting.Controls.Add(this.cmbEncoding);
            this.gb_Setting.Controls.Add(this.txtCustomEncoding);
            this.gb_Setting.Controls.Add(this.lbEncoding);
            this.gb_Setting.Controls.Add(this.lbl_warning_sql_extension);
            this.gb_Setting.Controls.Add(this.chkCustomizeFileName);
            this.gb_Setting.Controls.Add(this.btn_browse);
            this.gb_Setting.Controls.Add(this.txtOutputDir);
            this.gb_Setting.Controls.Add(this.txtOutputFilename);
            this.gb_Setting.Controls.Add(this.lblDestinationFolder);
            this.gb_Setting.Location = new System.Drawing.Point(3, 3);
            this.gb_Setting.Name = "gb_Setting";
            this.gb_Setting.Size = new System.Drawing.Size(800, 88);
            this.gb_Setting.TabIndex = 7;
            this.gb_Setting.TabStop = false;
            this.gb_Setting.Text = "Output Settings";
            // 
            // lbCustomEncoding
            // 
            this.lbCustomEncoding.Location = new System.Drawing.Point(375, 66);
            this.lbCustomEncoding.Name = "lbCustomEncoding";
            this.lbCustomEncoding.Size = new System.Drawing.Size(147, 13);
            this.lbCustomEncoding.TabIndex = 11;
            this.lbCustomEncoding.Text = "Custom Encoding";
            this.lbCustomEncoding.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.lbCustomEncoding.Visible = false;
            // 
            // cmbEncoding
            // 
            this.cmbEncoding.FormattingEnabled = true;
            this.cmbEncoding.Location = new System.Drawing.Point(132, 63);
            this.cmbEncoding.Name = "cmbEncoding";
            this.cmbEncoding.Size = new System.Drawing.Size(237, 21);
            this.cmbEncoding.TabIndex = 10;
            this.cmbEncoding.SelectedIndexChanged += new System.EventHandler(this.CmbEncoding_SelectedIndexChanged);
            // 
            // txtCustomEncoding
            // 
            this.txtCustomEncoding.Location = new System.Drawing.Point(528, 63);
            this.txtCustomEncoding.Name = "txtCustomEncoding";
            this.txtCustomEncoding.Size = new System.Drawing.Size(165, 20);
            this.txtCustomEncoding.TabIndex = 8;
            this.txtCustomEncoding.Visible = false;
            // 
            // lbEncoding
            // 
            this.lbEncoding.AutoSize = true;
            this.lbEncoding.Location = new System.Drawing.Point(8, 68);
            this.lbEncoding.Name = "lbEncoding";
            this.lbEncoding.Size = new System.Drawing.Size(52, 13);
            this.lbEncoding.TabIndex = 7;
            this.lbEncoding.Text = "Encoding";
            // 
            // lbl_warning_sql_extension
            // 
            this.lbl_warning_sql_extension.AutoSize = true;
            this.lbl_warning_sql_extension.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbl_warning_sql_extension.Location = new System.Drawing.Point(700, 19);
            this.lbl_warning_sql_extension.Name = "lbl_warning_sql_extension";
            this.lbl_warning_sql_extension.Size = new System.Drawing.Size(95, 13);
            this.lbl_warning_sql_extension.TabIndex = 6;
            this.lbl_warning_sql_extension.Text = "(without extension)";
            // 
            // chkCustomizeFileName
            // 
            this.chkCustomizeFileName.AutoSize = true;
            this.chkCustomizeFileName.Location = new System.Drawing.Point(9, 18);
            this.chkCustomizeFileName.Name = "chkCustomizeFileName";
            this.chkCustomizeFileName.Size = new System.Drawing.Size(120, 17);
            this.chkCustomizeFileName.TabIndex = 5;
            this.chkCustomizeFileName.Text = "Set output file name";
            this.chkCustomizeFileName.UseVisualStyleBackColor = true;
            this.chkCustomizeFileName.CheckedChanged += new System.EventHandler(this.ChkCustomizeFileName_CheckedChanged);
            // 
            // btn_browse
            // 
            this.btn_browse.AccessibleRole = System.Windows.Forms.AccessibleRole.None;
            this.btn_browse.Location = new System.Drawing.Point(704, 39);
            this.btn_browse.Name = "btn_browse";
            this.btn_browse.Size = new System.Drawing.Size(82, 20);
            this.btn_browse.TabIndex = 0;
            this.btn_browse.Text = "Browse";
            this.btn_browse.UseVisualStyleBackColor = true;
            this.btn_browse.Click += new System.EventHandler(this.Btn_browse_Click);
            // 
            // txtOutputDir
            // 
            this.txtOutputDir.Enabled = false;
            this.txtOutputDir.Location = new System.Drawing.Point(132, 40);
            this.txtOutputDir.Name = "txtOutputDir";
            this.txtOutputDir.Size = new System.Drawing.Size(562, 20);
            this.txtOutputDir.TabIndex = 4;
            this.txtOutputDir.Text = "";
            // 
            // txtOutputFilename
            // 
            this.txtOutputFilename.Enabled = false;
            this.txtOutputFilename.Location = new System.Drawing.Point(132, 17);
            this.txtOutputFilename.Name = "txtOutputFilename";
            this.txtOutputFilename.Size = new System.Drawing.Size(562, 20);
            this.txtOutputFilename.TabIndex = 1;
            // 
            // lblDestinationFolder
            // 
            this.lblDestinationFolder.AutoSize = true;
            this.lblDestinationFolder.Location = new System.Drawing.Point(5, 42);
            this.lblDestinationFolder.Name = "lblDestinationFolder";
            this.lblDestinationFolder.Size = new System.Drawing.Size(92, 13);
            this.lblDestinationFolder.TabIndex = 3;
            this.lblDestinationFolder.Text = "Destination Folder";
            // 
            // DumpingOptions
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.gb_Setting);
            this.Name = "DumpingOptions";
            this.Size = new System.Drawing.Size(813, 97);
            this.gb_Setting.ResumeLayout(false);
            this.gb_Setting.PerformLayout();
            this.ResumeLayout(false);
        }
    }
}
