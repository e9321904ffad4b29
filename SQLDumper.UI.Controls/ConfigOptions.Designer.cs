namespace SQLDumper.UI.Controls
{
    partial class ConfigOptions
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
            this.gbConfig = new System.Windows.Forms.GroupBox();
            this.chkProgressStatus = new System.Windows.Forms.CheckBox();
            this.lbBufferFlushFrequency = new System.Windows.Forms.Label();
            this.txtBufferFlushFrequency = new System.Windows.Forms.TextBox();
            this.chkUseAccelerator = new System.Windows.Forms.CheckBox();
            this.gbConfig.SuspendLayout();
            this.SuspendLayout();
            // 
            // gbConfig
            // 
            this.gbConfig.Controls.Add(this.chkProgressStatus);
            this.gbConfig.Controls.Add(this.lbBufferFlushFrequency);
            this.gbConfig.Controls.Add(this.txtBufferFlushFrequency);
            this.gbConfig.Controls.Add(this.chkUseAccelerator);
            this.gbConfig.Location = new System.Drawing.Point(3, 3);
            this.gbConfig.Name = "gbConfig";
            this.gbConfig.Size = new System.Drawing.Size(800, 37);
            this.gbConfig.TabIndex = 0;
            this.gbConfig.TabStop = false;
            this.gbConfig.Text = "Dump options";
            // 
            // chkProgressStatus
            // 
            this.chkProgressStatus.AutoSize = true;
            this.chkProgressStatus.Location = new System.Drawing.Point(187, 16);
            this.chkProgressStatus.Name = "chkProgressStatus";
            this.chkProgressStatus.Size = new System.Drawing.Size(133, 17);
            this.chkProgressStatus.TabIndex = 4;
            this.chkProgressStatus.Text = "Enable progress status";
            this.chkProgressStatus.UseVisualStyleBackColor = true;
            // 
            // lbBufferFlushFrequency
            // 
            this.lbBufferFlushFrequency.AutoSize = true;
            this.lbBufferFlushFrequency.Location = new System.Drawing.Point(414, 16);
            this.lbBufferFlushFrequency.Name = "lbBufferFlushFrequency";
            this.lbBufferFlushFrequency.Size = new System.Drawing.Size(110, 13);
            this.lbBufferFlushFrequency.TabIndex = 3;
            this.lbBufferFlushFrequency.Text = "Buffer flush frequency";
            // 
            // txtBufferFlushFrequency
            // 
            this.txtBufferFlushFrequency.Location = new System.Drawing.Point(367, 13);
            this.txtBufferFlushFrequency.Name = "txtBufferFlushFrequency";
            this.txtBufferFlushFrequency.Size = new System.Drawing.Size(43, 20);
            this.txtBufferFlushFrequency.TabIndex = 2;
            this.txtBufferFlushFrequency.Text = "750";
            // 
            // chkUseAccelerator
            // 
            this.chkUseAccelerator.AutoSize = true;
            this.chkUseAccelerator.Checked = true;
            this.chkUseAccelerator.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkUseAccelerator.Location = new System.Drawing.Point(7, 17);
            this.chkUseAccelerator.Name = "chkUseAccelerator";
            this.chkUseAccelerator.Size = new System.Drawing.Size(116, 17);
            this.chkUseAccelerator.TabIndex = 0;
            this.chkUseAccelerator.Text = "Enable Accelerator";
            this.chkUseAccelerator.UseVisualStyleBackColor = true;
            // 
            // ConfigOptions
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.gbConfig);
            this.Name = "ConfigOptions";
            this.Size = new System.Drawing.Size(807, 46);
            this.gbConfig.ResumeLayout(false);
            this.gbConfig.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.GroupBox gbConfig;
        private System.Windows.Forms.CheckBox chkUseAccelerator;
        private System.Windows.Forms.Label lbBufferFlushFrequency;
        private System.Windows.Forms.TextBox txtBufferFlushFrequency;
        private System.Windows.Forms.CheckBox chkProgressStatus;

    }
}
