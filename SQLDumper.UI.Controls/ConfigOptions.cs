/*
 * Exposes the option controls built by the designer as typed properties, so callers read and set
 * dump settings without touching the controls themselves. The constructor builds the controls
 * first and then replaces their designer captions with strings from the Language resources.
 */
using System;
using System.Windows.Forms;
using SQLDumper.UI.Resources;


namespace SQLDumper.UI.Controls
{
    public partial class ConfigOptions : UserControl
    {
        public ConfigOptions()
        {
            InitializeComponent();

            // Must run after InitializeComponent, because the controls it relabels are created
            // there.
            InitializeLabels();
        }

        /// <summary>
        /// Kept only as text box text, so it reads as 750 (the designer default) until set.
        /// </summary>
        public long FlushBufferFrequency
        {
            get 
            {
                // Empty text reads as 0; other text must parse as an Int64, so non-numeric input
                // throws FormatException.
                return !string.IsNullOrEmpty(txtBufferFlushFrequency.Text) ?
                    Convert.ToInt64(txtBufferFlushFrequency.Text) : 0;
            }
            set { txtBufferFlushFrequency.Text = value.ToString(); }
        }

        public bool EnableProgressStatus
        {
            get { return chkProgressStatus.Checked; }
            set { chkProgressStatus.Checked = value; }
        }

        public bool EnableAcceleratorVersion
        {
            get { return chkUseAccelerator.Checked; }
            set { chkUseAccelerator.Checked = value; }
        }

        public void InitializeLabels()
        {
            gbConfig.Text = Language.ConfigOptions_groupBox;

            chkProgressStatus.Text = Language.ConfigOptions_chkProgressStatus;
            lbBufferFlushFrequency.Text = Language.ConfigOptions_lbBufferFlushFrequency;
            chkUseAccelerator.Text = Language.ConfigOptions_chkUseAccelerator;
        }
    }
}
