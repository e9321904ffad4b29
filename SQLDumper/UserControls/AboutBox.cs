using System;
using System.Reflection;
using System.Windows.Forms;
using Bririvo.Core;

namespace SQLDumper.UserControls
{
    /// <summary>
    /// Shows the program's title, version and copyright, read from the entry assembly, and closes
    /// through OnClose.
    /// </summary>
    public class AboutBox : BaseUserControl
    {
        private Label lbTitle;
        private Label lbVersion;
        private Label lbCopyright;
        private Button btnOk;

        public AboutBox()
        {
            InitializeComponent();
            lbTitle.Text = AssemblyTitle;
            lbVersion.Text = AssemblyVersion;
            lbCopyright.Text = AssemblyCopyright;
        }

        private static Assembly EntryAssembly
        {
            // Falls back to the assembly holding this control when GetEntryAssembly gives null, so
            // the three properties below always have an assembly to read.
            get { return Assembly.GetEntryAssembly() ?? typeof(AboutBox).Assembly; }
        }

        public string AssemblyTitle
        {
            get
            {
                AssemblyTitleAttribute title = (AssemblyTitleAttribute)Attribute.GetCustomAttribute(EntryAssembly, typeof(AssemblyTitleAttribute));
                // A missing or empty title attribute falls back to the assembly's simple name.
                return title != null && title.Title.Length > 0 ? title.Title : EntryAssembly.GetName().Name;
            }
        }

        public string AssemblyVersion
        {
            get { return EntryAssembly.GetName().Version.ToString(); }
        }

        public string AssemblyCopyright
        {
            get
            {
                AssemblyCopyrightAttribute copyright = (AssemblyCopyrightAttribute)Attribute.GetCustomAttribute(EntryAssembly, typeof(AssemblyCopyrightAttribute));
                return copyright != null ? copyright.Copyright : string.Empty;
            }
        }

        private void btnOk_Click(object sender, EventArgs e)
        {
            // With no handler attached, the click does nothing.
            if (OnClose != null) OnClose(this, null);
        }

        private void InitializeComponent()
        {
            this.lbTitle = new System.Windows.Forms.Label();
            this.lbVersion = new System.Windows.Forms.Label();
            this.lbCopyright = new System.Windows.Forms.Label();
            this.btnOk = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // lbTitle
            // 
            this.lbTitle.BackColor = System.Drawing.SystemColors.ActiveCaption;
            this.lbTitle.Font = new System.Drawing.Font("Arial", 15F, System.Drawing.FontStyle.Bold);
            this.lbTitle.ForeColor = System.Drawing.SystemColors.ActiveCaptionText;
            this.lbTitle.Location = new System.Drawing.Point(0, 0);
            this.lbTitle.Name = "lbTitle";
            this.lbTitle.Size = new System.Drawing.Size(300, 27);
            this.lbTitle.TabIndex = 0;
            this.lbTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lbVersion
            // 
            this.lbVersion.Location = new System.Drawing.Point(12, 40);
            this.lbVersion.Name = "lbVersion";
            this.lbVersion.Size = new System.Drawing.Size(276, 20);
            this.lbVersion.TabIndex = 1;
            this.lbVersion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lbCopyright
            // 
            this.lbCopyright.Location = new System.Drawing.Point(12, 64);
            this.lbCopyright.Name = "lbCopyright";
            this.lbCopyright.Size = new System.Drawing.Size(276, 20);
            this.lbCopyright.TabIndex = 2;
            this.lbCopyright.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // btnOk
            // 
            this.btnOk.Location = new System.Drawing.Point(219, 96);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(69, 25);
            this.btnOk.TabIndex = 3;
            this.btnOk.Text = "OK";
            this.btnOk.UseVisualStyleBackColor = true;
            this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
            // 
            // AboutBox
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.Controls.Add(this.lbTitle);
            this.Controls.Add(this.lbVersion);
            this.Controls.Add(this.lbCopyright);
            this.Controls.Add(this.btnOk);
            this.Name = "AboutBox";
            this.Size = new System.Drawing.Size(300, 132);
            this.ResumeLayout(false);
        }
    }
}
