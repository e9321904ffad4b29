/*
 * Lays out a group of WinForms controls for scripting options and exposes each option as a typed
 * property. Every property reads or writes its control directly, so the controls hold all of the
 * state. The constructor builds the layout, puts localized captions in place through
 * InitializeLabels and then selects a default size unit. The numeric properties parse the text box
 * contents each time they are read. The four record-mode check boxes are linked by Click handlers,
 * and the ExecutingBehaviour setter calls these handlers too, so changes made in code keep the
 * one-checked rule.
 */
using SQLDumper.UI.Resources ;
using SQLDumper.Templates ;

namespace SQLDumper.UI.Controls
{
	using System;
	using System.ComponentModel;
	using System.Drawing;
	using System.Windows.Forms;
	using SizeType = SQLDumper.Core.Types.SizeType;


	/// <summary>
	/// Edits scripting options. The four record-handling check boxes act as one group in which
	/// exactly one stays checked.
	/// </summary>
	public class DumpingScriptingOptions : System.Windows.Forms.UserControl
	{
		internal System.Windows.Forms.GroupBox gb_options;
		internal System.Windows.Forms.CheckBox chkSortTables;
		/// <summary>
		/// Free text with no input filtering, so bad input shows up only when MaxFileSize is read,
		/// as an exception from that getter.
		/// </summary>
		internal System.Windows.Forms.TextBox txtMaxFilesize;
		internal System.Windows.Forms.CheckBox chkInsertColumns;
		internal System.Windows.Forms.Label lbl_MaxFilesize;
		internal System.Windows.Forms.CheckBox chkOneFileByTable;
		private System.Windows.Forms.CheckBox chkAddOnlyNewRecords;
		private System.Windows.Forms.CheckBox chkInsertBrackets;
		private System.Windows.Forms.CheckBox chkSetNoCountON;
		private System.Windows.Forms.CheckBox chkAddNewUpdateExistingRecords;
		private System.Windows.Forms.CheckBox chkIgnoreTime;
		private System.Windows.Forms.CheckBox chkSetIdentityOnOff;
		/// <summary>
		/// Starts as "1000" from InitializeComponent and is parsed only when SetGOEachNStatements
		/// is read.
		/// </summary>
		internal System.Windows.Forms.TextBox txtGO;
		internal System.Windows.Forms.Label lbSetGOEachNStatement;
		private System.Windows.Forms.CheckBox chkOnlyUpdateRecords;
		/// <summary>
		/// Checked by default in the designer, so a new control reports AddAllRecords until another
		/// mode is chosen.
		/// </summary>
		private System.Windows.Forms.CheckBox chkAddAllRecords;
		private System.Windows.Forms.CheckBox chkIncludeExecutionTime;
		private System.Windows.Forms.ComboBox cmbFileSizeType;

		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Managed components are released only on the Dispose path, not from a finalizer.
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			// Runs unconditionally, so the base control disposes its child controls in both cases.
			base.Dispose( disposing );
		}

		#region Designer generated code

		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.gb_options = new System.Windows.Forms.GroupBox() ;
			this.cmbFileSizeType = new System.Windows.Forms.ComboBox() ;
			this.chkIncludeExecutionTime = new System.Windows.Forms.CheckBox() ;
			this.chkAddAllRecords = new System.Windows.Forms.CheckBox() ;
			this.txtGO = new System.Windows.Forms.TextBox() ;
			this.lbSetGOEachNStatement = new System.Windows.Forms.Label() ;
			this.chkOnlyUpdateRecords = new System.Windows.Forms.CheckBox() ;
			this.chkInsertBrackets = new System.Windows.Forms.CheckBox() ;
			this.chkSetNoCountON = new System.Windows.Forms.CheckBox() ;
			this.chkAddNewUpdateExistingRecords = new System.Windows.Forms.CheckBox() ;
			this.chkIgnoreTime = new System.Windows.Forms.CheckBox() ;
			this.chkSetIdentityOnOff = new System.Windows.Forms.CheckBox() ;
			this.chkAddOnlyNewRecords = new System.Windows.Forms.CheckBox() ;
			this.chkSortTables = new System.Windows.Forms.CheckBox() ;
			this.txtMaxFilesize = new System.Windows.Forms.TextBox() ;
			this.chkInsertColumns = new System.Windows.Forms.CheckBox() ;
			this.lbl_MaxFilesize = new System.Windows.Forms.Label() ;
			this.chkOneFileByTable = new System.Windows.Forms.CheckBox() ;
			this.gb_options.SuspendLayout() ;
			this.SuspendLayout() ;
			// 
			// gb_options
			// 
			this.gb_options.Controls.AddRange (new System.Windows.Forms.Control[] {
																					  this.cmbFileSizeType,
																					  this.chkIncludeExecutionTime,
																					  this.chkAddAllRecords,
																					  this.txtGO,
																					  this.lbSetGOEachNStatement,
																					  this.chkOnlyUpdateRecords,
																					  this.chkInsertBrackets,
																					  this.chkSetNoCountON,
																					  this.chkAddNewUpdateExistingRecords,
																					  this.chkIgnoreTime,
																					  this.chkSetIdentityOnOff,
																					  this.chkAddOnlyNewRecords,
																					  this.chkSortTables,
																					  this.txtMaxFilesize,
																					  this.chkInsertColumns,
																					  this.lbl_MaxFilesize,
																					  this.chkOneFileByTable}) ;
			this.gb_options.Location = new System.Drawing.Point(3, 3) ;
			this.gb_options.Name = "gb_options" ;
			this.gb_options.Size = new System.Drawing.Size(800, 126) ;
			this.gb_options.TabIndex = 6 ;
			this.gb_options.TabStop = false ;
			this.gb_options.Text = "Scripting Options" ;
			// 
			// cmbFileSizeType
			// 
			this.cmbFileSizeType.FormattingEnabled = true;
			this.cmbFileSizeType.Items.AddRange(new object[] {
															  "Bytes",
															  "KB",
															  "MB",
															  "GB",
															  "TB"});
			this.cmbFileSizeType.Location = new System.Drawing.Point(63, 31);
			this.cmbFileSizeType.Name = "cmbFileSizeType";
			this.cmbFileSizeType.Size = new System.Drawing.Size(49, 21);
			this.cmbFileSizeType.TabIndex = 19;
			// 
			// chkIncludeExecutionTime
			// 
			this.chkIncludeExecutionTime.AutoSize = true;
			this.chkIncludeExecutionTime.Checked = true;
			this.chkIncludeExecutionTime.CheckState = System.Windows.Forms.CheckState.Checked;
			this.chkIncludeExecutionTime.Location = new System.Drawing.Point(9, 95);
			this.chkIncludeExecutionTime.Name = "chkIncludeExecutionTime";
			this.chkIncludeExecutionTime.Size = new System.Drawing.Size(199, 17);
			this.chkIncludeExecutionTime.TabIndex = 18;
			this.chkIncludeExecutionTime.Text = "Include execution date in file Header";
			this.chkIncludeExecutionTime.UseVisualStyleBackColor = true;
			// 
			// chkAddAllRecords
			// 
			this.chkAddAllRecords.AutoSize = true;
			this.chkAddAllRecords.Checked = true;
			this.chkAddAllRecords.CheckState = System.Windows.Forms.CheckState.Checked;
			this.chkAddAllRecords.Location = new System.Drawing.Point(297, 15) ;
			this.chkAddAllRecords.Name = "chkAddAllRecords" ;
			this.chkAddAllRecords.Size = new System.Drawing.Size(96, 17) ;
			this.chkAddAllRecords.TabIndex = 17 ;
			this.chkAddAllRecords.Text = "Add all records" ;
			this.chkAddAllRecords.UseVisualStyleBackColor = true ;
			this.chkAddAllRecords.Click += new System.EventHandler(this.ChkAddAllRecords_Click) ;
			// 
			// txtGO
			// 
			this.txtGO.Location = new System.Drawing.Point(560, 95) ;
			this.txtGO.Name = "txtGO" ;
			this.txtGO.Size = new System.Drawing.Size(47, 20) ;
			this.txtGO.TabIndex = 16 ;
			this.txtGO.Text = "1000" ;
			// 
			// lbSetGOEachNStatement
			// 
			this.lbSetGOEachNStatement.AutoSize = true;
			this.lbSetGOEachNStatement.Location = new System.Drawing.Point(606, 98) ;
			this.lbSetGOEachNStatement.Name = "lbSetGOEachNStatement" ;
			this.lbSetGOEachNStatement.Size = new System.Drawing.Size(124, 13) ;
			this.lbSetGOEachNStatement.TabIndex = 15 ;
			this.lbSetGOEachNStatement.Text = "Set GO Each N Records" ;
			// 
			// chkOnlyUpdateRecords
			// 
			this.chkOnlyUpdateRecords.AutoSize = true ;
			this.chkOnlyUpdateRecords.Location = new System.Drawing.Point(297, 75) ;
			this.chkOnlyUpdateRecords.Name = "chkOnlyUpdateRecords" ;
			this.chkOnlyUpdateRecords.Size = new System.Drawing.Size(121, 17) ;
			this.chkOnlyUpdateRecords.TabIndex = 14 ;
			this.chkOnlyUpdateRecords.Text = "Only update records" ;
			this.chkOnlyUpdateRecords.UseVisualStyleBackColor = true ;
			this.chkOnlyUpdateRecords.Click += new System.EventHandler(this.ChkOnlyUpdateRecords_Click) ;
			// 
			// chkInsertBrackets
			// 
			this.chkInsertBrackets.AutoSize = true;
			this.chkInsertBrackets.Location = new System.Drawing.Point(560, 75) ;
			this.chkInsertBrackets.Name = "chkInsertBrackets" ;
			this.chkInsertBrackets.Size = new System.Drawing.Size(97, 17) ;
			this.chkInsertBrackets.TabIndex = 13 ;
			this.chkInsertBrackets.Text = "Insert Brackets" ;
			this.chkInsertBrackets.UseVisualStyleBackColor = true ;
			// 
			// chkSetNoCountON
			// 
			this.chkSetNoCountON.AutoSize = true;
			this.chkSetNoCountON.Location = new System.Drawing.Point(560, 35) ;
			this.chkSetNoCountON.Name = "chkSetNoCountON" ;
			this.chkSetNoCountON.Size = new System.Drawing.Size(126, 17) ;
			this.chkSetNoCountON.TabIndex = 12 ;
			this.chkSetNoCountON.Text = "SET NO COUNT ON" ;
			this.chkSetNoCountON.UseVisualStyleBackColor = true ;
			// 
			// chkAddNewUpdateExistingRecords
			// 
			this.chkAddNewUpdateExistingRecords.AutoSize = true;
			this.chkAddNewUpdateExistingRecords.Location = new System.Drawing.Point(297, 55) ;
			this.chkAddNewUpdateExistingRecords.Name = "chkAddNewUpdateExistingRecords" ;
			this.chkAddNewUpdateExistingRecords.Size = new System.Drawing.Size(201, 17) ;
			this.chkAddNewUpdateExistingRecords.TabIndex = 11 ;
			this.chkAddNewUpdateExistingRecords.Text = "Add new and update existing records" ;
			this.chkAddNewUpdateExistingRecords.UseVisualStyleBackColor = true ;
			this.chkAddNewUpdateExistingRecords.Click += new System.EventHandler(this.ChkAddNewUpdateExistingRecords_Click) ;
			// 
			// chkIgnoreTime
			// 
			this.chkIgnoreTime.AutoSize = true;
			this.chkIgnoreTime.Location = new System.Drawing.Point(560, 55) ;
			this.chkIgnoreTime.Name = "chkIgnoreTime" ;
			this.chkIgnoreTime.Size = new System.Drawing.Size(184, 17) ;
			this.chkIgnoreTime.TabIndex = 10 ;
			this.chkIgnoreTime.Text = "Ignore Time on Datetime columns" ;
			this.chkIgnoreTime.UseVisualStyleBackColor = true ;
			// 
			// chkSetIdentityOnOff
			// 
			this.chkSetIdentityOnOff.AutoSize = true;
			this.chkSetIdentityOnOff.Location = new System.Drawing.Point(560, 15) ;
			this.chkSetIdentityOnOff.Name = "chkSetIdentityOnOff" ;
			this.chkSetIdentityOnOff.Size = new System.Drawing.Size(123, 17) ;
			this.chkSetIdentityOnOff.TabIndex = 9 ;
			this.chkSetIdentityOnOff.Text = "Set Identity ON/OFF" ;
			this.chkSetIdentityOnOff.UseVisualStyleBackColor = true ;
			// 
			// chkAddOnlyNewRecords
			// 
			this.chkAddOnlyNewRecords.AutoSize = true;
			this.chkAddOnlyNewRecords.Location = new System.Drawing.Point(297, 35) ;
			this.chkAddOnlyNewRecords.Name = "chkAddOnlyNewRecords" ;
			this.chkAddOnlyNewRecords.Size = new System.Drawing.Size(128, 17) ;
			this.chkAddOnlyNewRecords.TabIndex = 7 ;
			this.chkAddOnlyNewRecords.Text = "Add only new records" ;
			this.chkAddOnlyNewRecords.UseVisualStyleBackColor = true ;
			this.chkAddOnlyNewRecords.Click += new System.EventHandler(this.ChkAddOnlyNewRecords_Click) ;
			// 
			// chkSortTables
			// 
			this.chkSortTables.AutoSize = true;
			this.chkSortTables.Checked = true;
			this.chkSortTables.CheckState = System.Windows.Forms.CheckState.Checked;
			this.chkSortTables.Location = new System.Drawing.Point(9, 75) ;
			this.chkSortTables.Name = "chkSortTables" ;
			this.chkSortTables.Size = new System.Drawing.Size(128, 17) ;
			this.chkSortTables.TabIndex = 6 ;
			this.chkSortTables.Text = "Sort tables Sequence" ;
			this.chkSortTables.UseVisualStyleBackColor = true ;
			// 
			// txtMaxFilesize
			// 
			this.txtMaxFilesize.Location = new System.Drawing.Point(9, 31) ;
			this.txtMaxFilesize.Name = "txtMaxFilesize" ;
			this.txtMaxFilesize.Size = new System.Drawing.Size(48, 20) ;
			this.txtMaxFilesize.TabIndex = 4 ;
			this.txtMaxFilesize.Text = "50" ;
			// 
			// chkInsertColumns
			// 
			this.chkInsertColumns.AutoSize = true;
			this.chkInsertColumns.Location = new System.Drawing.Point(9, 55) ;
			this.chkInsertColumns.Name = "chkInsertColumns" ;
			this.chkInsertColumns.Size = new System.Drawing.Size(238, 17) ;
			this.chkInsertColumns.TabIndex = 1 ;
			this.chkInsertColumns.Text = "Insert column name's (even if isn't necessary)" ;
			this.chkInsertColumns.UseVisualStyleBackColor = true ;
			// 
			// lbl_MaxFilesize
			// 
			this.lbl_MaxFilesize.AutoSize = true;
			this.lbl_MaxFilesize.Location = new System.Drawing.Point(118, 36) ;
			this.lbl_MaxFilesize.Name = "lbl_MaxFilesize" ;
			this.lbl_MaxFilesize.Size = new System.Drawing.Size(67, 13) ;
			this.lbl_MaxFilesize.TabIndex = 3 ;
			this.lbl_MaxFilesize.Text = "Max. Filesize" ;
			// 
			// chkOneFileByTable
			// 
			this.chkOneFileByTable.AutoSize = true;
			this.chkOneFileByTable.Location = new System.Drawing.Point(9, 15) ;
			this.chkOneFileByTable.Name = "chkOneFileByTable" ;
			this.chkOneFileByTable.Size = new System.Drawing.Size(106, 17) ;
			this.chkOneFileByTable.TabIndex = 0 ;
			this.chkOneFileByTable.Text = "One file per table" ;
			this.chkOneFileByTable.UseVisualStyleBackColor = true ;
			// 
			// DumpingScriptingOptions
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6, 13) ;
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font ;
			this.Controls.Add(this.gb_options) ;
			this.Name = "DumpingScriptingOptions" ;
			this.Size = new System.Drawing.Size(808, 134) ;
			this.gb_options.ResumeLayout(false) ;
			this.gb_options.PerformLayout() ;
			this.ResumeLayout(false) ;
		}

		#endregion

		public DumpingScriptingOptions()
		{
			// Must come before InitializeLabels, which writes captions on the controls created
			// here.
			InitializeComponent() ;

			InitializeLabels() ;

			// FileSizeType reads SelectedItem without a null check, so a unit must be selected
			// from the start. MB is the default.
			this.cmbFileSizeType.SelectedItem = "MB" ;
		}

		public bool OneFileByTable
		{
			get { return chkOneFileByTable.Checked ; }
			set { chkOneFileByTable.Checked = value ; }
		}

		/// <summary>
		/// Empty text yields 0. Convert.ToInt32 throws FormatException for non-numeric text and
		/// OverflowException beyond the Int32 range. The number is counted in the unit chosen in
		/// FileSizeType.
		/// </summary>
		public int MaxFileSize
		{
			get 
			{
				// Only emptiness is caught here: whitespace such as " " still reaches
				// Convert.ToInt32 and throws FormatException.
				if (string.IsNullOrEmpty(this.txtMaxFilesize.Text))
					return 0 ;

				return Convert.ToInt32(this.txtMaxFilesize.Text) ;
			}
			// Writes the digits with no range check. For example, setting -5 stores "-5" and the
			// getter parses it back to -5.
			set { this.txtMaxFilesize.Text = value.ToString() ; }
		}

		public SizeType FileSizeType
		{
			get
			{
				// Starting at Bytes lets the "Bytes" case simply break.
				SizeType retVal = SizeType.Bytes ;

				// Compares against the exact item strings added in InitializeComponent, so those
				// items must not be renamed or localized. Any other text maps to Bytes.
				switch (this.cmbFileSizeType.SelectedItem.ToString())
				{
					case "Bytes":
						break;
					case "MB":
						retVal = SizeType.MegaBytes ;
						break ;
					case "KB":
						retVal = SizeType.KiloBytes ;
						break ;
					case "GB":
						retVal = SizeType.GigaBytes ;
						break ;
					case "TB":
						retVal = SizeType.TeraBytes ;
						break ;
					default:
						retVal = SizeType.Bytes ;
						break ;
				}

				return retVal ;
			}
			set
			{
				// Every branch of the switch assigns SizeDesc, so this initial value never reaches
				// the combo box.
				string SizeDesc = string.Empty ;

				switch (value)
				{
					case SizeType.GigaBytes:
						SizeDesc = "GB" ;
						break;
					case SizeType.KiloBytes:
						SizeDesc = "KB" ;
						break ;
					case SizeType.MegaBytes:
						SizeDesc = "MB" ;
						break ;
					case SizeType.TeraBytes:
						SizeDesc = "TB" ;
						break ;
					case SizeType.Bytes:
					// Undefined enum values, for example (SizeType)99, land here and select Bytes.
					default:
						SizeDesc = "Bytes" ;
						break ;
				}

				// SizeDesc must equal one of the combo box item strings for the selection to take
				// effect.
				this.cmbFileSizeType.SelectedItem = SizeDesc ;
			}
		}

		public bool AlwaysInsertColumnName
		{
			get { return this.chkInsertColumns.Checked ; }
			set { this.chkInsertColumns.Checked = value ; }
		}

		public bool SortTable
		{
			get { return chkSortTables.Checked ; }
			set { chkSortTables.Checked = value ; }
		}
		
		public bool HeaderIncludesExecutionDate
		{
			get { return chkIncludeExecutionTime.Checked ; }
			set { chkIncludeExecutionTime.Checked = value ; }
		}

		public ScriptingOptionsDef.ScriptingBehaviour ExecutingBehaviour
		{
			get 
			{
				// Checked in this order, so if several boxes were ever checked together
				// AddNewUpdateExisting wins. With none checked the result is AddAllRecords.
				if (chkAddNewUpdateExistingRecords.Checked)
					return ScriptingOptionsDef.ScriptingBehaviour.AddNewAndUpdateExistingRecords ;
				else if (chkAddOnlyNewRecords.Checked)
					return ScriptingOptionsDef.ScriptingBehaviour.AddOnlyNewRecords ;
				else if (chkOnlyUpdateRecords.Checked)
					return ScriptingOptionsDef.ScriptingBehaviour.OnlyUpdateRecords ;
				else
					return ScriptingOptionsDef.ScriptingBehaviour.AddAllRecords ;
			}
			set
			{
				// Setting Checked in code does not raise Click, so each case calls the matching
				// handler itself to uncheck the other three. The handlers ignore sender and e, so
				// null is passed.
				switch (value)
				{
					case ScriptingOptionsDef.ScriptingBehaviour.AddNewAndUpdateExistingRecords:
						chkAddNewUpdateExistingRecords.Checked = true ;
						// For example, with AddAllRecords checked, this checks the box and the
						// handler then sees it checked and clears the other three, so the getter
						// returns AddNewAndUpdateExistingRecords.
						ChkAddNewUpdateExistingRecords_Click(null, null);
						break;
					case ScriptingOptionsDef.ScriptingBehaviour.AddOnlyNewRecords:
						chkAddOnlyNewRecords.Checked = true ;
						ChkAddOnlyNewRecords_Click(null, null) ;
						break ;
					case ScriptingOptionsDef.ScriptingBehaviour.OnlyUpdateRecords:
						chkOnlyUpdateRecords.Checked = true ;
						ChkOnlyUpdateRecords_Click(null, null) ;
						break ;
					// Undefined values fall back to AddAllRecords, which is also what the getter
					// reports when no box is checked.
					case ScriptingOptionsDef.ScriptingBehaviour.AddAllRecords:
					default:
						chkAddAllRecords.Checked = true ;
						ChkAddAllRecords_Click(null, null) ;
						break ;
				}
			}
		}

		public bool SetIdentityOnOff
		{
			get { return this.chkSetIdentityOnOff.Checked ; }
			set { this.chkSetIdentityOnOff.Checked = value ; }
		}

		public bool SetNoCountOnOption
		{
			get { return chkSetNoCountON.Checked ; }
			set { chkSetNoCountON.Checked = value ; }
		}

		public bool IgnoreTimeInDateTime
		{
			get { return chkIgnoreTime.Checked ; }
			set { chkIgnoreTime.Checked = value ; }
		}

		public bool AlwaysInsertBrackets
		{
			get { return chkInsertBrackets.Checked ; }
			set { chkInsertBrackets.Checked = value ; }
		}

		/// <summary>
		/// Same parsing rules as MaxFileSize: empty text yields 0, and malformed or out-of-range
		/// text throws.
		/// </summary>
		public int SetGOEachNStatements
		{
			get 
			{
				if (string.IsNullOrEmpty(txtGO.Text))
					return 0 ;

				return Convert.ToInt32(txtGO.Text) ;
			}
			set { txtGO.Text = value.ToString() ; }
		}

		/// <summary>
		/// The size-unit items keep their fixed text because FileSizeType matches on it.
		/// </summary>
		public void InitializeLabels()
		{
			// Each line replaces a designer caption with a Language resource. chkSetIdentityOnOff
			// and chkSetNoCountON are not reassigned and keep their designer text.
			this.gb_options.Text = Language.DumpScripting_groupBox ;
			this.chkIncludeExecutionTime.Text = Language.DumpScripting_chkIncludeExecutionTime ;
			this.chkAddAllRecords.Text = Language.DumpScripting_chkAddAllRecords ;
			this.lbSetGOEachNStatement.Text = Language.DumpScripting_lbSetGOEachNStatement ;
			this.chkOnlyUpdateRecords.Text = Language.DumpScripting_chkOnlyUpdateRecords ;
			this.chkInsertBrackets.Text = Language.DumpScripting_chkInsertBrackets ;
			this.chkAddNewUpdateExistingRecords.Text = Language.DumpScripting_chkAddNewUpdateExistingRecords ;
			this.chkIgnoreTime.Text = Language.DumpScripting_chkIgnoreTime ;
			this.chkAddOnlyNewRecords.Text = Language.DumpScripting_chkAddOnlyNewRecords ;
			this.chkSortTables.Text = Language.DumpScripting_chkSortTables ;
			this.chkInsertColumns.Text = Language.DumpScripting_chkInsertColumns ;
			this.lbl_MaxFilesize.Text = Language.DumpScripting_lbl_MaxFilesize ;
			this.chkOneFileByTable.Text = Language.DumpScripting_chkOneFileByTable ;
		}

		/// <summary>
		/// AutoCheck toggles Checked before Click is raised, so clicking a checked box arrives here
		/// unchecked. The else branch re-checks it, keeping one mode always selected. The other
		/// three handlers follow the same rule.
		/// </summary>
		private void ChkAddAllRecords_Click(object sender, System.EventArgs e)
		{			
			if (chkAddAllRecords.Checked)
			{
				// Setting Checked in code raises no Click on these boxes, so their handlers do not
				// run and their else branches cannot re-check them.
				chkAddNewUpdateExistingRecords.Checked = false ;			
				chkAddOnlyNewRecords.Checked = false ;
				chkOnlyUpdateRecords.Checked = false ;
			}
			else
			{
				chkAddAllRecords.Checked= true ;
			}
		}
		
		/// <summary>
		/// For example, with AddAllRecords checked, a click here checks this box, the first branch
		/// clears AddAllRecords, and ExecutingBehaviour then returns AddOnlyNewRecords.
		/// </summary>
		private void ChkAddOnlyNewRecords_Click(object sender, System.EventArgs e)
		{			
			if (chkAddOnlyNewRecords.Checked)
			{
				chkAddNewUpdateExistingRecords.Checked = false ;
				chkAddAllRecords.Checked = false ;
				chkOnlyUpdateRecords.Checked = false ;
			}
			else
			{
				chkAddOnlyNewRecords.Checked= true ;
			}
		}

		/// <summary>
		/// The ExecutingBehaviour setter also calls this with null arguments right after checking
		/// the box, so on that path only the first branch runs.
		/// </summary>
		private void ChkAddNewUpdateExistingRecords_Click(object sender, System.EventArgs e)
		{
			if (chkAddNewUpdateExistingRecords.Checked)
			{
				chkAddAllRecords.Checked = false ;
				chkAddOnlyNewRecords.Checked = false ;
				chkOnlyUpdateRecords.Checked = false ;
			}
			else
			{
				chkAddNewUpdateExistingRecords.Checked= true ;
			}
		}

		private void ChkOnlyUpdateRecords_Click(object sender, System.EventArgs e)
		{
			// Reached as unchecked only from a user click on the already selected box. The setter
			// always checks the box before it calls this handler.
			if (chkOnlyUpdateRecords.Checked)
			{
				chkAddNewUpdateExistingRecords.Checked = false ;
				chkAddOnlyNewRecords.Checked = false ;
				chkAddAllRecords.Checked = false ;
			}
			else
			{
				chkOnlyUpdateRecords.Checked= true ;
			}
		}
	}
}
