/*
 * Hosts a panel that checks for a newer release by downloading a version string over HTTP and
 * comparing it with the running version. Run performs the check synchronously as four steps: build
 * the request, get the response, parse the body, compare. Each step is shown in a four-item status
 * list. Any failing step stores its exception text, shows the Details and alternative-method
 * links, writes a failure message and returns early. The links then let the user read the stored
 * error or hand the check to a browser page. The close button stays disabled while Run is working
 * and raises OnClose when clicked.
 */
using System;
using System.Net;
using System.IO;
using System.Text;
using System.Windows.Forms;
using SQLDumper.UI.Resources;

using Bririvo.Core;

namespace SQLDumper.UI.Controls
{    
    /// <summary>
    /// The constructor supplies the product title and the running version. Run is meant to be
    /// called after construction, while the panel is shown.
    /// </summary>
    public class CheckUpdates : BaseUserControl
    {
        #region Constants
        private const string URL_SQLDUMPER = "http://updates.example/";
        private const string URL_CHECK_UPDATES = "http://updates.example/files/version.txt";
        #endregion Constants

        private System.ComponentModel.IContainer components;
        internal System.Windows.Forms.Label lbl_title_check;
        internal StatusLabel.StatusLabel stat1;
        internal StatusLabel.StatusItem StatusItem4;
        internal StatusLabel.StatusItem StatusItem5;
        internal StatusLabel.StatusItem StatusItem6;
        internal StatusLabel.StatusItem StatusItem1;
        internal System.Windows.Forms.Label lbl_check_update;
        internal System.Windows.Forms.Button btnClosePanel;
        internal System.Windows.Forms.LinkLabel Details;
        internal System.Windows.Forms.LinkLabel lnkAlterMethod;
        private System.Windows.Forms.Label lbAlterMethodDescription;

        /// <summary>
        /// Holds the text of the last caught exception and stays empty until a step fails.
        /// Details_LinkClicked reads it.
        /// </summary>
        private string CheckUpdate_ExceptionErrorMessage = string.Empty;

        /// <summary>
        /// Used as the caption of the error message box.
        /// </summary>
        private string ProductTitle { get; set; }
        /// <summary>
        /// Compared with the downloaded version in Run and passed to the browser check in
        /// lnkAlterMethod_LinkClicked.
        /// </summary>
        private Version CurrentVersion { get; set; }

        public CheckUpdates(string productTitle, Version productVersion)
        {
            InitializeComponent();
            // This must follow InitializeComponent because it writes to the controls created
            // there.
            InitializeLabels();
            ProductTitle = productTitle;
            CurrentVersion = productVersion;
        }
        #region Init method
        /// <summary>
        /// Replaces the designer's English default texts with the current Language resource
        /// strings.
        /// </summary>
        public void InitializeLabels()
        {
            this.lbl_title_check.Text = Language.CheckUpdate_Title;
            this.StatusItem4.Text = Language.CheckUpdate_StatusConnecting;
            this.StatusItem5.Text = Language.CheckUpdate_StatusDownloading;
            this.StatusItem6.Text = Language.CheckUpdate_StatusCompleteTasks;
            this.StatusItem1.Text = Language.CheckUpdate_StatusCompareVersion;
            this.btnClosePanel.Text = Language.CheckUpdate_btnClosePanel;
            this.Details.Text = Language.CheckUpdate_Details;
            this.lnkAlterMethod.Text = Language.CheckUpdate_lnkAlterMethod;
            this.lbAlterMethodDescription.Text = Language.CheckUpdate_lbAlterMethodDescription;
        }
        #endregion Init method

        #region Public method

        /// <summary>
        /// Checks for any updates.
        /// </summary>
        public override void Run()
        {
            // The panel cannot be closed while a check runs. Every return path below enables the
            // button again.
            this.btnClosePanel.Enabled = false;

            Version VersionPageInternet;

            string MessageResult = string.Empty;

            // Run executes on the UI thread and blocks on the network. DoEvents and Refresh let
            // the status list repaint between steps.
            Application.DoEvents();

            // The result stays red on every failure path and turns green only after a successful
            // comparison.
            lbl_check_update.ForeColor = System.Drawing.Color.Red;
            // Items are indexed in the order they were added in InitializeComponent: 0 =
            // StatusItem4 (connecting), 1 = StatusItem5 (downloading), 2 = StatusItem6 (completing
            // tasks), 3 = StatusItem1 (comparing versions). Each stage sets all four so the list
            // never shows a leftover state from an earlier run.
            stat1.Items[0].Status = StatusLabel.StatusItem.CurrentStatus.Performing;
            stat1.Items[1].Status = StatusLabel.StatusItem.CurrentStatus.Waiting;
            stat1.Items[2].Status = StatusLabel.StatusItem.CurrentStatus.Waiting;
            stat1.Items[3].Status = StatusLabel.StatusItem.CurrentStatus.Waiting;
            this.Refresh();

            HttpWebRequest request;
            HttpWebResponse response;
            try
            {
                Application.DoEvents();
                request = HttpWebRequest.Create(URL_CHECK_UPDATES) as HttpWebRequest;
                request.MaximumAutomaticRedirections = 4;
                // This value is in kilobytes, so response headers are limited to 4 KB.
                request.MaximumResponseHeadersLength = 4;
                // The current Windows user's credentials are sent only if the server asks for
                // authentication.
                request.Credentials = CredentialCache.DefaultCredentials;
            }
            catch (Exception ex)
            {
                ShowErrorMessage(ex.Message);
                // The failure messages take the product site address as a format argument, so the
                // user is pointed to a manual check.
                lbl_check_update.Text = string.Format(Language.CheckUpdate_FailedConnection, URL_SQLDUMPER);
                this.btnClosePanel.Enabled = true;
                return;
            }

            stat1.Items[0].Status = StatusLabel.StatusItem.CurrentStatus.Success;
            stat1.Items[1].Status = StatusLabel.StatusItem.CurrentStatus.Performing;
            stat1.Items[2].Status = StatusLabel.StatusItem.CurrentStatus.Waiting;
            stat1.Items[3].Status = StatusLabel.StatusItem.CurrentStatus.Waiting;
            this.Refresh();
            try
            {
                Application.DoEvents();
                // HttpWebRequest.GetResponse throws a WebException for error status codes such as
                // 404 as well as for network failures. Both cases land in this catch.
                response = request.GetResponse() as HttpWebResponse;
            }
            catch (Exception ex)
            {
                ShowErrorMessage(ex.Message);
                lbl_check_update.Text = string.Format(Language.CheckUpdate_FailedDownload, URL_SQLDUMPER);
                this.btnClosePanel.Enabled = true;
                return;
            }
            
            Stream resStream = response.GetResponseStream();

            stat1.Items[0].Status = StatusLabel.StatusItem.CurrentStatus.Success;
            stat1.Items[1].Status = StatusLabel.StatusItem.CurrentStatus.Success;
            stat1.Items[2].Status = StatusLabel.StatusItem.CurrentStatus.Performing;
            stat1.Items[3].Status = StatusLabel.StatusItem.CurrentStatus.Waiting;
            this.Refresh();
            try
            {
                Application.DoEvents();
                StreamReader reader = new StreamReader(resStream, Encoding.UTF8);
                VersionPageInternet = new Version(reader.ReadToEnd());
                response.Close();
                reader.Close();
            }
            catch (Exception ex)
            {
                // The response is closed before leaving, because the return skips the close in the
                // try block.
                response.Close();
                ShowErrorMessage(ex.Message);
                lbl_check_update.Text = Language.CheckUpdate_GettingInformation;
                this.btnClosePanel.Enabled = true;
                return;
            }

            stat1.Items[0].Status = StatusLabel.StatusItem.CurrentStatus.Success;
            stat1.Items[1].Status = StatusLabel.StatusItem.CurrentStatus.Success;
            stat1.Items[2].Status = StatusLabel.StatusItem.CurrentStatus.Success;
            stat1.Items[3].Status = StatusLabel.StatusItem.CurrentStatus.Performing;
            this.Refresh();
            // Version compares Major, Minor, Build and Revision in that order, and unset parts
            // count as -1. For example, server "2.1" against current "2.0.5" is greater because
            // minor 1 > 0, so the update message is shown. Server "2.0" against current "2.0.0" is
            // smaller, because build -1 < 0, so the latest-version message is shown.
            if (VersionPageInternet > CurrentVersion)
            {
                // The new version and the site address are formatted into the message.
                MessageResult = string.Format(Language.CheckUpdate_AvailableVersion, VersionPageInternet, URL_SQLDUMPER);
            }
            else
            {
                MessageResult = Language.CheckUpdate_LatestVersion;
            }

            stat1.Items[0].Status = StatusLabel.StatusItem.CurrentStatus.Success;
            stat1.Items[1].Status = StatusLabel.StatusItem.CurrentStatus.Success;
            stat1.Items[2].Status = StatusLabel.StatusItem.CurrentStatus.Success;
            stat1.Items[3].Status = StatusLabel.StatusItem.CurrentStatus.Success;
            this.Refresh();
            try
            {
                Application.DoEvents();
                // Only here does the label turn green. Every earlier return leaves it red.
                lbl_check_update.Text = MessageResult;
                lbl_check_update.ForeColor = System.Drawing.Color.Green;
            }
            catch (Exception ex)
            {
                ShowErrorMessage(ex.Message);
                lbl_check_update.Text = Language.CheckUpdate_CannotCheck;
                this.btnClosePanel.Enabled = true;
                return;
            }

            this.btnClosePanel.Enabled = true;
        }

        /// <summary>
        /// Only the most recent exception message is kept for the Details link. This also reveals
        /// the alternative-method links, which start hidden.
        /// </summary>
        private void ShowErrorMessage(string ExceptionMessage)
        {
            CheckUpdate_ExceptionErrorMessage = ExceptionMessage;
            Details.Visible = true;
            lnkAlterMethod.Visible = true;
            lbAlterMethodDescription.Visible = true;
        }
        #endregion Public method

        /// <summary>
        /// Shows the stored exception text. The link stays hidden until ShowErrorMessage has run,
        /// so the message is not empty when the link can be clicked.
        /// </summary>
        private void Details_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            MessageBox.Show(CheckUpdate_ExceptionErrorMessage, ProductTitle, MessageBoxButtons.OK);
        }

        /// <summary>
        /// The running version goes into the query string as its ToString form, such as "2.0.5".
        /// </summary>
        private void lnkAlterMethod_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            // Opens the default browser so the server can compare the running version, passed in
            // the query string, without this client parsing anything.
            System.Diagnostics.Process.Start("http://updates.example/check_version.php?version=" + CurrentVersion.ToString());
        }

        private void btnClosePanel_Click(object sender, EventArgs e)
        {
            // The event is raised only when a handler is attached, and handlers receive null event
            // args.
            if (OnClose != null)
            {
                OnClose(this, null);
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
        /// Lays out the panel. The status items' initial states set here are overwritten at the
        /// start of Run. Details, lnkAlterMethod and lbAlterMethodDescription start hidden and are
        /// shown only by ShowErrorMessage.
        /// </summary>
        private void InitializeComponent()
        {
            this.lbl_title_check = new System.Windows.Forms.Label();
            this.stat1 = new StatusLabel.StatusLabel();
            this.StatusItem4 = new StatusLabel.StatusItem();
            this.StatusItem5 = new StatusLabel.StatusItem();
            this.StatusItem6 = new StatusLabel.StatusItem();
            this.StatusItem1 = new StatusLabel.StatusItem();
            this.lbl_check_update = new System.Windows.Forms.Label();
            this.btnClosePanel = new System.Windows.Forms.Button();
            this.Details = new System.Windows.Forms.LinkLabel();
            this.lnkAlterMethod = new System.Windows.Forms.LinkLabel();
            this.lbAlterMethodDescription = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // lbl_title_check
            // 
            this.lbl_title_check.BackColor = System.Drawing.SystemColors.ActiveCaption;
            this.lbl_title_check.Font = new System.Drawing.Font("Arial", 15F, System.Drawing.FontStyle.Bold);
            this.lbl_title_check.ForeColor = System.Drawing.SystemColors.ActiveCaptionText;
            this.lbl_title_check.Location = new System.Drawing.Point(0, 0);
            this.lbl_title_check.Name = "lbl_title_check";
            this.lbl_title_check.Size = new System.Drawing.Size(300, 27);
            this.lbl_title_check.TabIndex = 19;
            this.lbl_title_check.Text = "Check Updates      ";
            this.lbl_title_check.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // stat1
            // 
            this.stat1.CompleteImage = null;
            this.stat1.ImageSize = new System.Drawing.Size(12, 12);
            this.stat1.Items.Add(this.StatusItem4);
            this.stat1.Items.Add(this.StatusItem5);
            this.stat1.Items.Add(this.StatusItem6);
            this.stat1.Items.Add(this.StatusItem1);
            this.stat1.Location = new System.Drawing.Point(44, 37);
            this.stat1.Name = "stat1";
            this.stat1.PendingImage = null;
            this.stat1.Size = new System.Drawing.Size(192, 85);
            this.stat1.SquareColor = System.Drawing.Color.CornflowerBlue;
            this.stat1.TabIndex = 17;
            this.stat1.Text = "StatusLabel1";
            this.stat1.TickColor = System.Drawing.Color.LimeGreen;
            // 
            // StatusItem4
            // 
            this.StatusItem4.Name = "";
            this.StatusItem4.Status = StatusLabel.StatusItem.CurrentStatus.Success;
            this.StatusItem4.Text = "Connecting";
            // 
            // StatusItem5
            // 
            this.StatusItem5.Name = "";
            this.StatusItem5.Status = StatusLabel.StatusItem.CurrentStatus.Performing;
            this.StatusItem5.Text = "Downloading";
            // 
            // StatusItem6
            // 
            this.StatusItem6.Name = "";
            this.StatusItem6.Status = StatusLabel.StatusItem.CurrentStatus.Waiting;
            this.StatusItem6.Text = "Completing tasks";
            // 
            // StatusItem1
            // 
            this.StatusItem1.Name = "";
            this.StatusItem1.Status = StatusLabel.StatusItem.CurrentStatus.Waiting;
            this.StatusItem1.Text = "Compare Versions";
            // 
            // lbl_check_update
            // 
            this.lbl_check_update.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbl_check_update.Location = new System.Drawing.Point(41, 125);
            this.lbl_check_update.Name = "lbl_check_update";
            this.lbl_check_update.Size = new System.Drawing.Size(195, 33);
            this.lbl_check_update.TabIndex = 18;
            // 
            // btnClosePanel
            // 
            this.btnClosePanel.Location = new System.Drawing.Point(208, 158);
            this.btnClosePanel.Name = "btnClosePanel";
            this.btnClosePanel.Size = new System.Drawing.Size(69, 25);
            this.btnClosePanel.TabIndex = 20;
            this.btnClosePanel.Text = "Close";
            this.btnClosePanel.UseVisualStyleBackColor = true;
            this.btnClosePanel.Click += new System.EventHandler(this.btnClosePanel_Click);
            // 
            // Details
            // 
            this.Details.Location = new System.Drawing.Point(44, 158);
            this.Details.Name = "Details";
            this.Details.Size = new System.Drawing.Size(117, 23);
            this.Details.TabIndex = 21;
            this.Details.TabStop = true;
            this.Details.Text = "Click here for details";
            this.Details.Visible = false;
            this.Details.VisitedLinkColor = System.Drawing.Color.Blue;
            this.Details.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.Details_LinkClicked);
            // 
            // lnkAlterMethod
            // 
            this.lnkAlterMethod.AutoSize = true;
            this.lnkAlterMethod.Location = new System.Drawing.Point(2, 189);
            this.lnkAlterMethod.Name = "lnkAlterMethod";
            this.lnkAlterMethod.Size = new System.Drawing.Size(54, 13);
            this.lnkAlterMethod.TabIndex = 22;
            this.lnkAlterMethod.TabStop = true;
            this.lnkAlterMethod.Text = "Click here";
            this.lnkAlterMethod.Visible = false;
            this.lnkAlterMethod.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkAlterMethod_LinkClicked);
            // 
            // lbAlterMethodDescription
            // 
            this.lbAlterMethodDescription.AutoSize = true;
            this.lbAlterMethodDescription.Location = new System.Drawing.Point(55, 189);
            this.lbAlterMethodDescription.Name = "lbAlterMethodDescription";
            this.lbAlterMethodDescription.Size = new System.Drawing.Size(222, 13);
            this.lbAlterMethodDescription.TabIndex = 23;
            this.lbAlterMethodDescription.Text = " to check version using an alternative method";
            this.lbAlterMethodDescription.Visible = false;
            // 
            // CheckUpdates
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.Controls.Add(this.lbAlterMethodDescription);
            this.Controls.Add(this.lbl_title_check);
            this.Controls.Add(this.stat1);
            this.Controls.Add(this.lbl_check_update);
            this.Controls.Add(this.btnClosePanel);
            this.Controls.Add(this.Details);
            this.Controls.Add(this.lnkAlterMethod);
            this.Name = "CheckUpdates";
            this.Size = new System.Drawing.Size(300, 212);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
