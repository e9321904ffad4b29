/*
 * Shows the progress of a running job in a WinForms control: a total bar and a current-item bar
 * with percent labels, plus start and elapsed time. The constructor builds the controls, replaces
 * their captions with localized text and sets both bars to a 0–100 range. The caller runs Start,
 * then feeds values through the write-only properties, then runs Stop, which hides the bars and
 * clears the text.
 */
using SQLDumper.UI.Resources ;

namespace SQLDumper.UI.Controls
{
	using System;

	using System.Drawing;
	using System.ComponentModel;
	using System.Windows.Forms;

	public class ProcessStatus : System.Windows.Forms.UserControl
	{
		internal System.Windows.Forms.GroupBox gb_process;
		internal System.Windows.Forms.Label lbl_elapsed;
		internal System.Windows.Forms.Label lbl_start_time;
		internal System.Windows.Forms.Label lbl_start;
		internal System.Windows.Forms.Label lbl_elapsed_time;
		internal System.Windows.Forms.Label lbl_percent;
		internal System.Windows.Forms.ProgressBar prgBarTotal;
		internal System.Windows.Forms.ProgressBar prgBarItem;
		internal System.Windows.Forms.Label lbItemPercent;
		private System.Windows.Forms.Label lbItemName;
		private System.Windows.Forms.Label lbTotalProgress;
	
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		
		#region Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.gb_process = new System.Windows.Forms.GroupBox() ;
			this.lbItemPercent = new System.Windows.Forms.Label() ;
			this.lbItemName = new System.Windows.Forms.Label() ;
			this.lbTotalProgress = new System.Windows.Forms.Label() ;
			this.prgBarItem = new System.Windows.Forms.ProgressBar() ;
			this.lbl_elapsed = new System.Windows.Forms.Label() ;
			this.lbl_start_time = new System.Windows.Forms.Label() ;
			this.lbl_start = new System.Windows.Forms.Label() ;
			this.lbl_elapsed_time = new System.Windows.Forms.Label() ;
			this.lbl_percent = new System.Windows.Forms.Label() ;
			this.prgBarTotal = new System.Windows.Forms.ProgressBar() ;
			this.gb_process.SuspendLayout() ;
			this.SuspendLayout() ;
			// 
			// gb_process
			// 
			this.gb_process.Controls.AddRange (new System.Windows.Forms.Control[] {
																					   this.lbItemPercent,
																					   this.lbItemName,
																					   this.lbTotalProgress,
																					   this.prgBarItem,
																					   this.lbl_elapsed,
																					   this.lbl_start_time,
																					   this.lbl_start,
																					   this.lbl_elapsed_time,
																					   this.lbl_percent,
																					   this.prgBarTotal}) ;
			this.gb_process.Location = new System.Drawing.Point(3, 3) ;
			this.gb_process.Name = "gb_process" ;
			this.gb_process.Size = new System.Drawing.Size(800, 81) ;
			this.gb_process.TabIndex = 4 ;
			this.gb_process.TabStop = false ;
			this.gb_process.Text = "Process Status" ;
			// 
			// lbItemPercent
			// 
			this.lbItemPercent.Location = new System.Drawing.Point(754, 40) ;
			this.lbItemPercent.Name = "lbItemPercent" ;
			this.lbItemPercent.Size = new System.Drawing.Size(40, 14) ;
			this.lbItemPercent.TabIndex = 10 ;
			this.lbItemPercent.TextAlign = System.Drawing.ContentAlignment.TopRight ;
			// 
			// lbItemName
			// 
			this.lbItemName.Location = new System.Drawing.Point(6, 40) ;
			this.lbItemName.Name = "lbItemName" ;
			this.lbItemName.Size = new System.Drawing.Size(218, 15) ;
			this.lbItemName.TabIndex = 9 ;
			this.lbItemName.Text = "Item Progress";
			this.lbItemName.Visible = false ;
			// 
			// lbTotalProgress
			// 
			this.lbTotalProgress.Location = new System.Drawing.Point(6, 19) ;
			this.lbTotalProgress.Name = "lbTotalProgress" ;
			this.lbTotalProgress.Size = new System.Drawing.Size(218, 15) ;
			this.lbTotalProgress.TabIndex = 8 ;
			this.lbTotalProgress.Text = "Total Progress";
			this.lbTotalProgress.Visible = false ;
			// 
			// prgBarItem
			// 
			this.prgBarItem.Location = new System.Drawing.Point(230, 40) ;
			this.prgBarItem.Name = "prgBarItem" ;
			this.prgBarItem.Size = new System.Drawing.Size(518, 15) ;
			this.prgBarItem.Style = System.Windows.Forms.ProgressBarStyle.Continuous ;
			this.prgBarItem.TabIndex = 7 ;
			this.prgBarItem.Visible = false ;
			// 
			// lbl_elapsed
			// 
			this.lbl_elapsed.AutoSize = true;
			this.lbl_elapsed.Location = new System.Drawing.Point(175, 63) ;
			this.lbl_elapsed.Name = "lbl_elapsed" ;
			this.lbl_elapsed.Size = new System.Drawing.Size(74, 13) ;
			this.lbl_elapsed.TabIndex = 6 ;
			this.lbl_elapsed.Text = "Elapsed Time:";
			this.lbl_elapsed.Visible = false ;
			// 
			// lbl_start_time
			// 
			this.lbl_start_time.AutoSize = true;
			this.lbl_start_time.Location = new System.Drawing.Point(64, 63) ;
			this.lbl_start_time.Name = "lbl_start_time" ;
			this.lbl_start_time.Size = new System.Drawing.Size(0, 13) ;
			this.lbl_start_time.TabIndex = 5 ;
			// 
			// lbl_start
			// 
			this.lbl_start.AutoSize = true;
			this.lbl_start.Location = new System.Drawing.Point(6, 63) ;
			this.lbl_start.Name = "lbl_start" ;
			this.lbl_start.Size = new System.Drawing.Size(58, 13) ;
			this.lbl_start.TabIndex = 4 ;
			this.lbl_start.Text = "Start Time:";
			this.lbl_start.Visible = false ;
			// 
			// lbl_elapsed_time
			// 
			this.lbl_elapsed_time.AutoSize = true;
			this.lbl_elapsed_time.Location = new System.Drawing.Point(255, 64) ;
			this.lbl_elapsed_time.Name = "lbl_elapsed_time" ;
			this.lbl_elapsed_time.Size = new System.Drawing.Size(0, 13) ;
			this.lbl_elapsed_time.TabIndex = 3 ;
			// 
			// lbl_percent
			// 
			this.lbl_percent.Location = new System.Drawing.Point(754, 19) ;
			this.lbl_percent.Name = "lbl_percent" ;
			this.lbl_percent.Size = new System.Drawing.Size(40, 14) ;
			this.lbl_percent.TabIndex = 1 ;
			this.lbl_percent.TextAlign = System.Drawing.ContentAlignment.MiddleRight ;
			// 
			// prgBarTotal
			// 
			this.prgBarTotal.Location = new System.Drawing.Point(230, 19) ;
			this.prgBarTotal.Name = "prgBarTotal" ;
			this.prgBarTotal.Size = new System.Drawing.Size(518, 15) ;
			this.prgBarTotal.Style = System.Windows.Forms.ProgressBarStyle.Continuous ;
			this.prgBarTotal.TabIndex = 0 ;
			this.prgBarTotal.Visible = false ;
			// 
			// ProcessStatus
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6, 13) ;
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font ;
			this.Controls.Add(this.gb_process) ;
			this.Name = "ProcessStatus" ;
			this.Size = new System.Drawing.Size(808, 91) ;
			this.gb_process.ResumeLayout(false) ;
			this.gb_process.PerformLayout() ;
			this.ResumeLayout(false) ;
		}
		#endregion

		public ProcessStatus()
		{
			InitializeComponent() ;

			// Must follow InitializeComponent, since it overwrites the designer's hardcoded
			// English captions.
			InitializeLabels() ;

			// The percentage setters write straight to ProgressBar.Value, which throws
			// ArgumentOutOfRangeException outside Minimum..Maximum, so callers must pass 0 to 100.
			this.prgBarTotal.Minimum = 0 ;
			this.prgBarTotal.Maximum = 100 ;

			this.prgBarItem.Minimum = 0 ;
			this.prgBarItem.Maximum = 100 ;			
		}	
			
		public int TotalPercentage
		{
			set 
			{
				prgBarTotal.Value = value ;
				// Refresh repaints at once instead of waiting for the message loop to handle the
				// invalidation.
				prgBarTotal.Refresh() ;

				
				this.lbl_percent.Text = value.ToString() + " %" ;
				this.lbl_percent.Refresh() ;
			}
		}

		public int ItemPercentage
		{
			set 
			{
				prgBarItem.Value = value ;
				prgBarItem.Refresh() ;

				
				this.lbItemPercent.Text = value.ToString() + " %" ;
				this.lbItemPercent.Refresh() ;
			}
		}
		
		public string ItemName
		{
			set
			{				
				// Setting a name is what reveals both caption labels; Start and Stop hide them
				// again.
				this.lbItemName.Visible = true ;
				this.lbTotalProgress.Visible = true ;

				int iMaxLength = 50 ;

				string strItem = value ;

				// A 60-character name becomes its first 47 characters plus "...", 50 in all; a
				// null value throws at Length.
				if (strItem.Length > iMaxLength)
				{
					strItem = strItem.Substring(0, iMaxLength - 3) + "..." ;
				}

				lbItemName.Text = strItem ;
				lbItemName.Refresh() ;
			}
		}
		
		public TimeSpan ElapsedTime
		{
			set 
			{
				// Days are dropped, so a span of 1 day 2:03:04 shows as 02:03:04.
				this.lbl_elapsed_time.Text = value.Hours.ToString("00")
					+ ":" + value.Minutes.ToString("00") 
					+ ":" + value.Seconds.ToString("00") ;
			}
		}
		
		private DateTime StartTime
		{
			set
			{
				this.lbl_start_time.Text = value.ToString("HH:mm:ss") ;
			}
		}
	
		public void InitializeLabels()
		{
			this.gb_process.Text = Language.ProcessStatus_groupBox ;

			this.lbItemName.Text = Language.ProcessStatus_lbItemName ;
			this.lbTotalProgress.Text = Language.ProcessStatus_lbTotalProgress;

			this.lbl_elapsed.Text = Language.ProcessStatus_lbl_elapsed ;

			this.lbl_start.Text = Language.ProcessStatus_lbl_start ;
		}

		public void Start()
		{
			// Reads the clock once, so both writes of the start label show the same instant.
			DateTime start = DateTime.Now ;
			StartTime = start ;

			this.lbl_start_time.Text = start.ToString("HH:mm:ss") ;

			this.prgBarTotal.Visible = true ;
			this.prgBarItem.Visible = true ;

			this.lbl_elapsed.Visible = true ;
			this.lbl_start.Visible = true ;
			this.lbl_start_time.Visible = true ;

			this.prgBarItem.Value = 0 ;
			this.prgBarTotal.Value = 0 ;

			this.lbItemName.Visible = false ;
			this.lbTotalProgress.Visible = false ;
			this.lbItemPercent.Text = "0 %" ;
			this.lbl_percent.Text = "0 %" ;
			// Elapsed time stays blank until the caller first sets ElapsedTime.
			this.lbl_elapsed_time.Text = string.Empty ;			
		}

		public void Stop()
		{
			this.prgBarTotal.Visible = false ;
			this.prgBarItem.Visible = false ;

			this.lbl_elapsed.Visible = false ;
			this.lbl_start.Visible = false ;
			this.lbl_start_time.Visible = false ;

			this.prgBarItem.Value = 0 ;
			this.prgBarTotal.Value = 0 ;

			this.lbItemName.Visible = false ;
			this.lbTotalProgress.Visible = false ;
			// The percent labels stay visible but are emptied, while the bars and time captions
			// are hidden.
			this.lbItemPercent.Text = string.Empty ;
			this.lbl_percent.Text = string.Empty ;
			this.lbl_elapsed_time.Text = string.Empty ;
		}
	}
}
