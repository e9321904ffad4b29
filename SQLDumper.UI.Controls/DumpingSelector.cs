/*
 * Lets the user choose which tables and views go into a dump, set per-column options for each
 * chosen one, and keep a list of custom SQL queries keyed by table name. The host assigns Tables,
 * Views and SqlQueries and calls FillInfo, which splits each list into an available box and a
 * selected box by Table.Checked. The move buttons shift names between the boxes and flip Checked
 * on the Table that Core.Commons.Find.Table returns for that name. Selecting a chosen name fills
 * the column checklist and option panel, and edits in those controls are written into the matching
 * Column. The fillingListBoxs flag is shared by all these paths so that handlers ignore list
 * changes the code makes itself, while the custom-query grid is rebound from SqlQueries after
 * every change.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using SQLDumper.Core.Helpers;
using SQLDumper.Core.Structure;
using static SQLDumper.Core.Types;
using Bririvo.Utilities;

namespace SQLDumper.UI.Controls
{
    /// <summary>
    /// UserControl for handle table and view objects for dump process
    /// </summary>
    public class DumpingSelector : UserControl
    {
        /// <summary>
        /// Set while the code itself rebuilds or selects list items, so the column-list ItemCheck
        /// and SelectedIndexChanged handlers ignore those changes and do not copy them back into a
        /// Column.
        /// </summary>
        bool fillingListBoxs;
        #region properties
        /// <summary>
        /// Must be assigned before FillInfo; a null list fails in FillListBox when its Count is
        /// read.
        /// </summary>
        public List<Table> Tables {get; set;}
        /// <summary>
        /// Same rules as Tables, for the views tab; both lists are read and changed through the
        /// same helper methods.
        /// </summary>
        public List<Table> Views {get; set;}
        /// <summary>
        /// May be null; BtnNewQueryOk creates the list when the first query is added.
        /// </summary>
        public List<TSqlQuery> SqlQueries { get; set; }
        #endregion
        #region methods
        /// <summary>
        /// InitializeComponent must run first, because every later step touches the controls it
        /// creates.
        /// </summary>
        public DumpingSelector()
        {
            InitializeComponent();
            // Replaces the designer's default texts with localized resource strings.
            InitializeLabels();
            // events handler connection
            lstAllTables.MouseDoubleClick += new MouseEventHandler(LstAllTables_MouseDoubleClick);
            // A double-click on an available name does what the > button does; these two handlers
            // are attached here, not in InitializeComponent.
            lstAllViews.MouseDoubleClick += new MouseEventHandler(LstAllViews_MouseDoubleClick);
            // These two strings go to Translator.StringToOrderByDirection, and EnableColumnOptions
            // falls back to "ASC" by value, so renaming them breaks both.
            this.cmbTableOrderDirection.Items.Add("ASC");
            this.cmbTableOrderDirection.Items.Add("DESC");
            // This raises SelectedIndexChanged, which does nothing yet because no table is
            // selected, so GetSelectedColumn returns null before Tables is read.
            this.cmbTableOrderDirection.SelectedIndex = 0;
            // The views combo gets the same two strings and starting selection as the tables
            // combo, with the same harmless first event.
            this.cmbViewOrderDirection.Items.Add("ASC");
            this.cmbViewOrderDirection.Items.Add("DESC");
            this.cmbViewOrderDirection.SelectedIndex = 0;
        }

        /// <summary>
        /// Rebuilds the whole panel from Tables, Views and SqlQueries. Clearing first lets it run
        /// again after those lists are replaced without duplicating entries.
        /// </summary>
        public void FillInfo()
        {
            // Tables are filled before Views, and each call selects the first checked item of its
            // own list and loads that item's columns.
            Initialize();
            FillListBox(Tables, lstAllTables, lstTablesSelection, chkColumnTableSelection);
            FillListBox(Views, lstAllViews, lstViewsSelection, chkColumnViewSelection);
            FillGVCustomQueries(SqlQueries);
        }

        /// <summary>
        /// Table and view tabs share one resource string for each matching label pair, for example
        /// lbTop and lbTopView.
        /// </summary>
        public void InitializeLabels()
        {
            this.gd_DumpSelector.Text = SQLDumper.UI.Resources.Language.DumpSelector_groupBox;
            lbTop.Text = SQLDumper.UI.Resources.Language.DumpSelector_lbTop;
            lbTopView.Text = SQLDumper.UI.Resources.Language.DumpSelector_lbTop;
            lbWhereClause.Text = SQLDumper.UI.Resources.Language.DumpSelector_lbWhereClause;
            lbWhereClauseView.Text = SQLDumper.UI.Resources.Language.DumpSelector_lbWhereClause;
            lbOrderDirection.Text = SQLDumper.UI.Resources.Language.DumpSelector_lbOrderDirection;
            lbOrderDirectionView.Text = SQLDumper.UI.Resources.Language.DumpSelector_lbOrderDirection;
            lbOrderId.Text = SQLDumper.UI.Resources.Language.DumpSelector_lbOrderId;
            lbOrderIdView.Text = SQLDumper.UI.Resources.Language.DumpSelector_lbOrderId;
            lbColumnOptions.Text = SQLDumper.UI.Resources.Language.DumpSelector_lbColumnOptions;
            lbColumnOptionView.Text = SQLDumper.UI.Resources.Language.DumpSelector_lbColumnOptions;
            lbColumnsToDump.Text = SQLDumper.UI.Resources.Language.DumpSelector_lbColumnsToDump;
            lbColumnsToDumpView.Text = SQLDumper.UI.Resources.Language.DumpSelector_lbColumnsToDump;
            tabTables.Text = SQLDumper.UI.Resources.Language.DumpSelector_tabTables;
            tabViews.Text = SQLDumper.UI.Resources.Language.DumpSelector_tabViews;
            lbAvailableTables.Text = SQLDumper.UI.Resources.Language.DumpSelector_lbAvailableTables;
            lbTablesToDump.Text = SQLDumper.UI.Resources.Language.DumpSelector_lbTablesToDump;
            lbViewsToDump.Text = SQLDumper.UI.Resources.Language.DumpSelector_lbViewsToDump;
            lbAvailableViews.Text = SQLDumper.UI.Resources.Language.DumpSelector_lbAvailableViews;
            tabCustomQueries.Text = SQLDumper.UI.Resources.Language.DumpSelector_tabCustomQueries;
            btnTestSqlQuery.Text = SQLDumper.UI.Resources.Language.DumpSelector_btnTestSqlQuery;
            btnNewQueryOk.Text = SQLDumper.UI.Resources.Language.DumpSelector_btnNewQueryOk;
            btnSQLQueryCancel.Text = SQLDumper.UI.Resources.Language.DumpSelector_btnSQLQueryCancel;
            lbSQLQuery.Text = SQLDumper.UI.Resources.Language.DumpSelector_lbSQLQuery;
            lbTableName.Text = SQLDumper.UI.Resources.Language.DumpSelector_lbTableName;
            btnDelRow.Text = SQLDumper.UI.Resources.Language.DumpSelector_btnDelRow;
            btnAddRow.Text = SQLDumper.UI.Resources.Language.DumpSelector_btnAddRow;
        }

        /// <summary>
        /// Empties every list and rebinds the query grid to nothing, so no names or rows remain
        /// from an earlier fill.
        /// </summary>
        private void Initialize()
        {
            lstAllTables.Items.Clear();
            lstTablesSelection.Items.Clear();
            chkColumnTableSelection.Items.Clear();
            lstAllViews.Items.Clear();
            lstViewsSelection.Items.Clear();
            chkColumnViewSelection.Items.Clear();
            // Passing null rebuilds the grid columns and binds an empty source, so the grid shows
            // headers and no rows.
            FillGVCustomQueries(null);
        }
        #endregion

        #region events
        /// <summary>
        /// ChooseAll runs only after the user confirms with OK; Cancel leaves both boxes and every
        /// Table unchanged.
        /// </summary>
        private void ChooseAllTables_Click(object sender, EventArgs e)
        {
            if(MessageBox.Show(SQLDumper.UI.Resources.Language.DumpSelector_AddAllTables, SQLDumper.UI.Resources.Language.Main_MessageTitle, MessageBoxButtons.OKCancel, MessageBoxIcon.Information) == DialogResult.OK)
                ChooseAll(Tables, lstAllTables, lstTablesSelection, chkColumnTableSelection);
        }

        private void ChooseAllViews_Click(object sender, EventArgs e)
        {
            if (MessageBox.Show(SQLDumper.UI.Resources.Language.DumpSelector_AddAllViews, SQLDumper.UI.Resources.Language.Main_MessageTitle, MessageBoxButtons.OKCancel, MessageBoxIcon.Information) == DialogResult.OK)
                ChooseAll(Views, lstAllViews, lstViewsSelection, chkColumnViewSelection);
        }

        /// <summary>
        /// As with choosing all, Cancel leaves everything as it was.
        /// </summary>
        private void DropAllTables_Click(object sender, EventArgs e)
        {
            if(MessageBox.Show(SQLDumper.UI.Resources.Language.DumpSelector_RemoveAllTables, SQLDumper.UI.Resources.Language.Main_MessageTitle, MessageBoxButtons.OKCancel, MessageBoxIcon.Information) == DialogResult.OK)
            DropAll(Tables, lstAllTables, lstTablesSelection, chkColumnTableSelection);
        }

        private void DropAllViews_Click(object sender, EventArgs e)
        {
            if (MessageBox.Show(SQLDumper.UI.Resources.Language.DumpSelector_RemoveAllViews, SQLDumper.UI.Resources.Language.Main_MessageTitle, MessageBoxButtons.OKCancel, MessageBoxIcon.Information) == DialogResult.OK)
                DropAll(Views, lstAllViews, lstViewsSelection, chkColumnViewSelection);
        }

        /// <summary>
        /// Moves only the names selected in the available box; with none selected nothing changes.
        /// </summary>
        private void ChooseOneTable_Click(object sender, EventArgs e)
        {
            ChooseOne(Tables, lstAllTables, lstTablesSelection, chkColumnTableSelection);
        }

        private void ChooseOneView_Click(object sender, EventArgs e)
        {
            ChooseOne(Views, lstAllViews, lstViewsSelection, chkColumnViewSelection);
        }

        /// <summary>
        /// Moves the names selected in the selection box back to the available box and empties the
        /// column checklist.
        /// </summary>
        private void DropOneTable_Click(object sender, EventArgs e)
        {
            DropOne(Tables, lstAllTables, lstTablesSelection, chkColumnTableSelection);
        }

        private void DropOneView_Click(object sender, EventArgs e)
        {
            DropOne(Views, lstAllViews, lstViewsSelection, chkColumnViewSelection);
        }

        /// <summary>
        /// When the selection is cleared, SelectedItem is null and the column checklist keeps what
        /// it last showed. In a multi-select box SelectedItem is the first selected name.
        /// </summary>
        private void LstTablesSelection_SelectedIndexChanged(object sender, EventArgs e)
        {
            if(lstTablesSelection.SelectedItem != null)
            {
                // FillColumns selects and checks items itself, and the flag keeps those events
                // from being written back into the model.
                fillingListBoxs = true;
                FillColumns(Tables, lstTablesSelection, chkColumnTableSelection,
                    Format.ToString(lstTablesSelection.SelectedItem));
                fillingListBoxs = false;
            }
        }

        /// <summary>
        /// Same as the tables handler, for the views tab.
        /// </summary>
        private void LstViewsSelection_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (lstViewsSelection.SelectedItem != null)
            {
                fillingListBoxs = true;
                FillColumns(Views, lstViewsSelection, chkColumnViewSelection,
                    Format.ToString(lstViewsSelection.SelectedItem));
                fillingListBoxs = false;
            }
        }

        /// <summary>
        /// Only a user-driven selection loads the column's options; during a rebuild FillColumns
        /// loads them itself.
        /// </summary>
        private void chkColumnTableSelection_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (!fillingListBoxs)
                EnableColumnOptions(Tables, lstTablesSelection, chkColumnTableSelection);
        }

        private void chkColumnViewSelection_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (!fillingListBoxs)
                EnableColumnOptions(Views, lstViewsSelection, chkColumnViewSelection);
        }

        /// <summary>
        /// ItemCheck fires before the box changes its state, so the new state is read from
        /// e.NewValue rather than from the list.
        /// </summary>
        private void chkColumnTableSelection_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            if(!fillingListBoxs)
                ChangeColumnProperty(Tables, lstTablesSelection, chkColumnTableSelection,
                    e.NewValue);
        }

        private void chkColumnViewSelection_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            if (!fillingListBoxs)
                ChangeColumnProperty(Views, lstViewsSelection, chkColumnViewSelection,
                    e.NewValue);
        }

        /// <summary>
        /// Moves every selected available name, as the &gt; button does, not only the one under the
        /// pointer.
        /// </summary>
        private void LstAllTables_MouseDoubleClick(object sender, EventArgs e)
        {
            ChooseOne(Tables, lstAllTables, lstTablesSelection, chkColumnTableSelection);
        }

        private void LstAllViews_MouseDoubleClick(object sender, EventArgs e)
        {
            ChooseOne(Views, lstAllViews, lstViewsSelection, chkColumnViewSelection);
        }

        /// <summary>
        /// The TOP value is stored on whichever table is selected when the box loses focus.
        /// </summary>
        private void TxtTop_LostFocus(object sender, EventArgs e)
        {
            // Format.ToInt turns the text into a number, and it is stored on the table whose
            // BigName equals the selected name.
            ChangeItemTOPvalue(Tables, Format.ToString(
                lstTablesSelection.SelectedItem), Format.ToInt(txtTop.Text));
        }

        /// <summary>
        /// Same as TxtTop_LostFocus, for the selected view.
        /// </summary>
        private void TxtTopView_LostFocus(object sender, EventArgs e)
        {
            ChangeItemTOPvalue(Views, Format.ToString(
                lstViewsSelection.SelectedItem), Format.ToInt(txtTopView.Text));
        }

        /// <summary>
        /// Puts unchecked items in the available list and checked ones in the selection list. Both
        /// lists are sorted, so the item selected is the first checked one in the order of items,
        /// which need not be the top row shown.
        /// </summary>
        private void FillListBox(List<Table> items, ListBox lstAll, ListBox lstSelected,
            System.Windows.Forms.CheckedListBox chkColumn)
        {
            // Each table goes into exactly one of the two boxes under its BigName, which is also
            // the name Find.Table later looks up.
            for (int i = 0, leni = items.Count; i < leni; i++)
            {
                if (!items[i].Checked) // table is not checked
                {
                    // insert into all tables listbox
                    lstAll.Items.Add(items[i].BigName);
                }
                else// table is checked
                {
                    // insert into selected tables listbox
                    lstSelected.Items.Add(items[i].BigName);
                    
                    // select the first item
                    if (lstSelected.Items.Count.Equals(1))
                    {
                        // Setting SelectedItem raises SelectedIndexChanged, whose handler runs
                        // FillColumns under the flag before the explicit call below runs.
                        lstSelected.SelectedItem = items[i].BigName;
                        FillColumns(items, lstSelected, chkColumn, items[i].BigName);
                    }
                }
            }
        }

        /// <summary>
        /// Loads the where clause, order index and direction of the checklist's selected Column
        /// into the option panel of the matching tab; with no matching column the panel is left as
        /// it was.
        /// </summary>
        private void EnableColumnOptions(List<Table> items, ListBox lstSelection,
            System.Windows.Forms.CheckedListBox chkColumn)
        {
            Column colSelected = GetSelectedColumn(items, lstSelection,
                chkColumn);
            if(colSelected != null)
            {
                // Chosen by reference: any checklist other than the views one is treated as the
                // tables checklist.
                bool view = chkColumn == chkColumnViewSelection;
                (view ? txtViewWhereClause : txtTableWhereClause).Text = colSelected.WhereClause;
                // NumericUpDown.Value throws ArgumentOutOfRangeException outside Minimum..Maximum,
                // and the designer keeps the default range of 0 to 100, so OrderByIndex must stay
                // within it.
                (view ? nudViewOrderId : nudTableOrderId).Value = colSelected.OrderByIndex;
                string orderString = Translator.OrderByDirectionToString(colSelected.OrderByDirection);
                // An empty direction string shows as "ASC", so the combo always has a selection.
                (view ? cmbViewOrderDirection : cmbTableOrderDirection).SelectedItem = (string.IsNullOrEmpty(orderString))? "ASC": orderString;
            }
        }

        /// <summary>
        /// Shows the named table's TOP value and its columns, each checked as its Column.Checked
        /// says, then selects the first column and loads its options. A table with no columns
        /// leaves the list empty and the options panel unchanged.
        /// </summary>
        private void FillColumns(List<Table> items, ListBox lstSelected,
            System.Windows.Forms.CheckedListBox chkColumns, string tableName)
        {
            Table tbSelected = Core.Commons.Find.Table(items, tableName);
            Column column = null;
            // The flag stays set while the list is rebuilt, also when a nested selection handler
            // has already cleared it, so adding checked items writes nothing back.
            bool filling = fillingListBoxs;
            fillingListBoxs = true;
            // An ID of zero or less is taken as "not found"; the result is used without a null
            // check.
            if (tbSelected.ID > 0)
            {
                (chkColumns == chkColumnViewSelection ? txtTopView : txtTop).Text = tbSelected.Top.ToString();
                // The checklist is cleared only when the table is found, so an unknown name leaves
                // the previous columns on screen.
                chkColumns.Items.Clear();
                for (int i = 0, lenCols = tbSelected.Columns.Count; i < lenCols; i++)
                {
                    column = tbSelected.Columns[i];
                    chkColumns.Items.Add(column.Name, column.Checked);
                    if (i == 0)
                    {
                        // Selecting index 0 raises the checklist's SelectedIndexChanged, which the
                        // flag turns off, so the options are loaded by the explicit call that
                        // follows.
                        chkColumns.SelectedIndex = 0;
                        EnableColumnOptions(items, lstSelected, chkColumns);
                    }
                }
                // Repainted as a whole: Mono can draw the last item added before its check mark is set.
                chkColumns.Invalidate();
            }
            // The earlier value is put back, so callers such as ChooseAll that set the flag
            // themselves keep it set until they clear it.
            fillingListBoxs = filling;
        }

        /// <summary>
        /// Unlike CheckAll and UncheckOne, this leaves each item's column settings as they were.
        /// </summary>
        private void UncheckAll(List<Table> items)
        {
            for (int i = 0, leni = items.Count; i < leni; i++)
                items[i].Checked = false;
        }

        /// <summary>
        /// Resets column filters and ordering on every item, including ones already selected, so
        /// choosing all discards earlier per-column settings.
        /// </summary>
        private void CheckAll(List<Table> items)
        {
            for (int i = 0, leni = items.Count; i < leni; i++)
            {
                items[i].Checked = true;
                ResetColumnsInfo(items[i]);
            }
        }

        /// <summary>
        /// Unlike UncheckOne and CheckAll, this keeps the column settings, which were already reset
        /// when the table was last dropped.
        /// </summary>
        private void CheckOne(List<Table> items, string itemSelected)
        {
            Table itemFound = Core.Commons.Find.Table(items, itemSelected);
            // An ID of zero or less means the name was not found, and nothing changes.
            if(itemFound.ID > 0)
                itemFound.Checked = true;
        }

        /// <summary>
        /// Because the column settings are cleared, a table that is moved back and chosen again
        /// starts with no filter and ascending order.
        /// </summary>
        private void UncheckOne(List<Table> items, string itemSelected)
        {
            Table itemFound = Core.Commons.Find.Table(items, itemSelected);
            if (itemFound.ID > 0)
            {
                itemFound.Checked = false;
                ResetColumnsInfo(itemFound);
            }
        }

        /// <summary>
        /// Moves every available item to the selection list, selects the first one and shows its
        /// columns.
        /// </summary>
        private void ChooseAll(List<Table> items, ListBox lstOrig, ListBox lstDest,
            System.Windows.Forms.CheckedListBox chkColumns)
        {
            // Set for the whole move so that the selection and check events raised while items
            // move and columns load are not written back.
            fillingListBoxs = true;
            // The items are copied before the source is cleared; in the other order nothing would
            // be moved.
            lstDest.Items.AddRange(lstOrig.Items);
            lstOrig.Items.Clear();
            // Setting SelectedItem on a multi-select list adds to the selection, so the old
            // selection is cleared first to leave exactly one selected item.
            lstDest.SelectedItems.Clear();
            // The destination is sorted, so its first item may be a name that was chosen earlier
            // rather than one just moved.
            if(lstDest.Items.Count > 0)
            {
                lstDest.SelectedItem = lstDest.Items[0];
                FillColumns(items, lstDest, chkColumns,
                    Format.ToString(lstDest.SelectedItem));
            }
            CheckAll(items);
            fillingListBoxs = false;
        }

        /// <summary>
        /// The callers ask for confirmation first. The option panel keeps whatever values it last
        /// showed.
        /// </summary>
        private void DropAll(List<Table> items,ListBox lstOrig, ListBox lstDest,
            System.Windows.Forms.CheckedListBox chkColumns)
        {
            // Same copy-then-clear order as in ChooseAll.
            lstOrig.Items.AddRange(lstDest.Items);
            lstDest.Items.Clear();
            chkColumns.Items.Clear();
            UncheckAll(items);
        }

        /// <summary>
        /// Moves every selected item back to the available list. The loop runs backward because
        /// RemoveAt shifts later indexes, and each item is read for the other list and for
        /// UncheckOne before it is removed.
        /// </summary>
        private void DropOne(List<Table> items,ListBox lstOrig, ListBox lstDest,
            System.Windows.Forms.CheckedListBox chkColumns)
        {
            // With nothing selected the loop is skipped, but the column checklist is still cleared
            // below.
            if (lstDest.SelectedItems.Count > 0)
            {
                for (int i = lstDest.Items.Count - 1; i >= 0; i--)
                {
                    if (lstDest.GetSelected(i))
                    {
                        lstOrig.Items.Add(lstDest.Items[i]);
                        // On this multi-select box, setting SelectedItem adds to the selection, so
                        // every moved name ends up selected in the available list.
                        lstOrig.SelectedItem = lstDest.Items[i];
                        // The name is read before RemoveAt, because after removal index i holds a
                        // different item or is out of range.
                        UncheckOne(items, Format.ToString(lstDest.Items[i]));
                        lstDest.Items.RemoveAt(i);
                    }
                }
            }
            // No selected item remains after the move, so the column list is emptied, even when
            // nothing was selected.
            chkColumns.Items.Clear();
        }

        /// <summary>
        /// Moves all selected available items to the selection list and marks them checked.
        /// </summary>
        private void ChooseOne(List<Table> items,ListBox lstOrig, ListBox lstDest,
            System.Windows.Forms.CheckedListBox chkColumns)
        {
            // Stays empty when no name is moved, and then nothing is selected and no columns are
            // loaded.
            string itemSelected = string.Empty;
            fillingListBoxs = true;
            if (lstOrig.SelectedItems.Count > 0)
            {
                // Clears the old selection so that the moved name becomes the only selected item
                // in the destination box.
                lstDest.SelectedItems.Clear();
                // iterate backward to remove items from listbox
                for (int i = lstOrig.Items.Count - 1; i >= 0; i--)
                {
                    if (lstOrig.GetSelected(i))
                    {
                        lstDest.Items.Add(lstOrig.Items[i]);
                        // Because the loop runs backward, this ends holding the topmost selected
                        // item, which is then selected and shown. For example, selecting rows 2
                        // and 5 leaves the name from row 2.
                        itemSelected = Format.ToString(lstOrig.Items[i]);
                        // Each moved name is marked checked as it moves, not only the one that
                        // ends up shown.
                        CheckOne(items, itemSelected);
                        lstOrig.Items.RemoveAt(i);
                    }
                }

                if(!string.IsNullOrEmpty(itemSelected))
                {
                    // lstDest is sorted, so the item is found by its value, not by the position it
                    // was added at.
                    lstDest.SelectedItem = itemSelected;
                    FillColumns(items, lstDest, chkColumns, itemSelected);
                }
            }
            // Cleared only at the end, so the selection and check events raised by FillColumns
            // above were all ignored.
            fillingListBoxs = false;
        }

        /// <summary>
        /// Returns the column whose name equals the checked list's selected item, using
        /// case-sensitive Equals, in the table selected in lstSelected. Returns null when no table
        /// is selected or no name matches.
        /// </summary>
        private Column GetSelectedColumn(List<Table> items, ListBox lstSelected,
            System.Windows.Forms.CheckedListBox chkColumns)
        {
            // Multi-select boxes report the first selected name, so with several tables selected
            // the column is looked up in that first one.
            if(lstSelected.SelectedItem != null)
            {
                Table tbSelected = Core.Commons.Find.Table(items,
                    Format.ToString(lstSelected.SelectedItem));

                for (int i = 0; i < tbSelected.Columns.Count; i++)
                    if (tbSelected.Columns[i].Name.Equals(
                        Format.ToString(chkColumns.SelectedItem)))
                        return tbSelected.Columns[i];
            }
            return null;
        }

        /// <summary>
        /// Clears the filter, sets the direction to Ascending and the index to 0 on every column.
        /// Column.Checked, which says whether a column is dumped, is left unchanged.
        /// </summary>
        private void ResetColumnsInfo(Table item)
        {
            for (int i = 0; i < item.Columns.Count; i++)
            {
                item.Columns[i].WhereClause = string.Empty;
                item.Columns[i].OrderByDirection = OrderByDirection.Ascending;
                item.Columns[i].OrderByIndex = 0;
            }
        }

        /// <summary>
        /// The Column changed is the one selected in the checklist, found by name, not the one at
        /// the event's item index.
        /// </summary>
        private void ChangeColumnProperty(List<Table> items, ListBox lstSelected,
            System.Windows.Forms.CheckedListBox chkColumns, CheckState itemCheckState)
        {
            Column colItem = GetSelectedColumn(items, lstSelected, chkColumns);
            if(colItem != null)
            {
                    // An Indeterminate state counts as unchecked.
                    colItem.Checked = itemCheckState.Equals(CheckState.Checked);
            }
        }

        /// <summary>
        /// The text is stored as typed; nothing here checks its syntax.
        /// </summary>
        private void ChangeColumnWhereClause(List<Table> items, ListBox lstSelected,
            System.Windows.Forms.CheckedListBox chkColumns, string whereClause)
        {
            Column colItem = GetSelectedColumn(items, lstSelected, chkColumns);
            if (colItem != null)
            {
                colItem.WhereClause = whereClause;
                FillColumns(items, lstSelected, chkColumns, colItem.Name);
            }
        }

        /// <summary>
        /// Stores the order index on the selected Column of the selected table.
        /// </summary>
        private void ChangeColumnOrderId(List<Table> items, ListBox lstSelected,
            System.Windows.Forms.CheckedListBox chkColumns, int orderId)
        {
            Column colItem = GetSelectedColumn(items, lstSelected, chkColumns);
            if (colItem != null)
            {
                colItem.OrderByIndex = orderId;
                FillColumns(items, lstSelected, chkColumns, colItem.Name);
            }
        }

        /// <summary>
        /// Translator.StringToOrderByDirection turns the combo text "ASC" or "DESC" into an
        /// OrderByDirection value.
        /// </summary>
        private void ChangeColumnOrderDirection(List<Table> items, ListBox lstSelected,
            System.Windows.Forms.CheckedListBox chkColumns, string orderDirection)
        {
            Column colItem = GetSelectedColumn(items, lstSelected, chkColumns);
            if (colItem != null)
            {
                colItem.OrderByDirection = 
                    Translator.StringToOrderByDirection(orderDirection);
                FillColumns(items, lstSelected, chkColumns, colItem.Name);
            }
        }

        /// <summary>
        /// No range check is made, so zero or a negative number is stored as given.
        /// </summary>
        private void ChangeItemTOPvalue(List<Table> items, string itemSelected,
            int topValue)
        {
            Table tbItem = Core.Commons.Find.Table(items, itemSelected);
            if (tbItem.ID > 0)
            {
                tbItem.Top = topValue;
            }
        }

        // Events
        private void TxtTableWhereClause_LostFocus(object sender, EventArgs e)
        {
            // The where clause is saved only when the box loses focus, not on each keystroke.
            ChangeColumnWhereClause(Tables, lstTablesSelection,
                chkColumnTableSelection, txtTableWhereClause.Text);
        }

        /// <summary>
        /// The cast drops any fraction; the designer leaves DecimalPlaces at its default, so the
        /// value is a whole number between 0 and 100.
        /// </summary>
        private void NudTableOrderId_ValueChanged(object sender, EventArgs e)
        {
            ChangeColumnOrderId(Tables, lstTablesSelection,
                chkColumnTableSelection, (int)nudTableOrderId.Value);
        }

        /// <summary>
        /// Raised both by the user and when EnableColumnOptions sets the direction of a newly
        /// selected column.
        /// </summary>
        private void CmbTableOrderDirection_SelectedIndexChanged(object sender, EventArgs e)
        {
            ChangeColumnOrderDirection(Tables, lstTablesSelection,
                chkColumnTableSelection, Format.ToString(cmbTableOrderDirection.SelectedItem));
        }

        // Events 
        private void TxtViewWhereClause_LostFocus(object sender, EventArgs e)
        {
            // Same as the tables handler, for the selected view's column.
            ChangeColumnWhereClause(Views, lstViewsSelection,
                chkColumnViewSelection, txtViewWhereClause.Text);
        }

        /// <summary>
        /// Same as NudTableOrderId_ValueChanged, for the views tab.
        /// </summary>
        private void NudViewOrderId_ValueChanged(object sender, EventArgs e)
        {
            ChangeColumnOrderId(Views, lstViewsSelection,
                chkColumnViewSelection, (int)nudViewOrderId.Value);
        }

        /// <summary>
        /// Same as the tables handler, for the views tab.
        /// </summary>
        private void CmbViewOrderDirection_SelectedIndexChanged(object sender, EventArgs e)
        {
            ChangeColumnOrderDirection(Views, lstViewsSelection,
                chkColumnViewSelection, Format.ToString(cmbViewOrderDirection.SelectedItem));
        }


        // Fill Custom Queries Grid
        private void FillGVCustomQueries(List<TSqlQuery> sqlCustomQueries)
        {
            // Columns are rebuilt on every call, and only these three appear because
            // AutoGenerateColumns is off. Each DataPropertyName must match a TSqlQuery property
            // name, and the order the columns are added must match GridViewColumnIndex.
            // Unbound first, so rebuilding the columns does not make the grid re-read the old list
            // (after a row is deleted its current row would lie past the end).
            this.gridViewCustomQueries.DataSource = null;
            // Queries are added through the panel only, so the grid offers no empty new row.
            this.gridViewCustomQueries.AllowUserToAddRows = false;
            this.gridViewCustomQueries.AutoGenerateColumns = false;
            this.gridViewCustomQueries.Columns.Clear();

            System.Windows.Forms.DataGridViewTextBoxColumn columnTableName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            columnTableName.HeaderText = SQLDumper.UI.Resources.Language.DumpSelector_Grid_HeaderTablename;
            // Name and DataPropertyName are both "TableName"; the grid reads the cell value from
            // the TSqlQuery property with that name.
            columnTableName.Name = "TableName";
            columnTableName.Width = 175;
            columnTableName.DataPropertyName = "TableName";
            this.gridViewCustomQueries.Columns.Add(columnTableName);

            System.Windows.Forms.DataGridViewTextBoxColumn columnCustomQuery = new System.Windows.Forms.DataGridViewTextBoxColumn();
            columnCustomQuery.HeaderText = SQLDumper.UI.Resources.Language.DumpSelector_Grid_HeaderCustomQuery;
            columnCustomQuery.Name = "TSqlStatement";
            columnCustomQuery.Width = 425;
            columnCustomQuery.DataPropertyName = "TSqlStatement";
            // Keeps a long statement on one line in its cell instead of wrapping it and making the
            // row taller.
            columnCustomQuery.DefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.gridViewCustomQueries.Columns.Add(columnCustomQuery);

            // The button column has no DataPropertyName, so it is unbound and each row shows the
            // same Edit text.
            System.Windows.Forms.DataGridViewButtonColumn columnEdit = new System.Windows.Forms.DataGridViewButtonColumn();
            columnEdit.HeaderText = SQLDumper.UI.Resources.Language.DumpSelector_Grid_HeaderAction;
            columnEdit.Width = 100;
            columnEdit.Text = SQLDumper.UI.Resources.Language.DumpSelector_Grid_Edit;
            columnEdit.UseColumnTextForButtonValue = true;
            this.gridViewCustomQueries.Columns.Add(columnEdit);

            // A new BindingSource on each call makes the grid show the current contents of the
            // list, since a List raises no change events after SqlQueries is edited.
            System.Windows.Forms.BindingSource bindingSource = new System.Windows.Forms.BindingSource();
            // A null list gives a source with no rows, which is how Initialize empties the grid.
            bindingSource.DataSource = sqlCustomQueries;
            gridViewCustomQueries.DataSource = bindingSource;
        }

        /// <summary>
        /// These values are the grid column positions in the order FillGVCustomQueries adds them.
        /// </summary>
        private enum GridViewColumnIndex
        { 
            /// <summary>
            /// tableName and tSqlQuery are read in CellEndEdit, and editQuery is tested in
            /// CellClick.
            /// </summary>
            tableName = 0,
            tSqlQuery = 1,
            editQuery = 2,
        };

        /// <summary>
        /// Both fields are cleared so the panel starts empty. OK then adds a new entry unless the
        /// typed table name matches an existing one.
        /// </summary>
        private void BtnAddRow_Click(object sender, EventArgs e)
        {
            txtTableName.Text = string.Empty;
            txtSQLQuery.Text = string.Empty;
            this.pnlSQLQuery.Visible = true;
        }

        private void BtnDelRow_Click(object sender, EventArgs e)
        {
            // CurrentRow is null when the grid has no rows, and in that case nothing is removed.
            if (gridViewCustomQueries.CurrentRow != null && gridViewCustomQueries.CurrentRow.Index >= 0)
            {
                // The grid row index doubles as the SqlQueries index; this holds because the grid
                // is bound to that list in order.
                SqlQueries.RemoveAt(gridViewCustomQueries.CurrentRow.Index);
                // Rebinding shows the shorter list, and the grid then picks a new current row.
                FillGVCustomQueries(SqlQueries);
            }
        }

        private void BtnSQLQueryCancel_Click(object sender, EventArgs e)
        {
            // Only hides the panel; the typed text stays until Add Row clears it or an Edit click
            // replaces it.
            this.pnlSQLQuery.Visible = false;
        }

        private void BtnNewQueryOk_Click(object sender, EventArgs e)
        {
            bool inserted = false;
            // Called before the save; it returns whatever the inputs are, so the steps below run
            // for empty names and statements as well.
            ValidateData(txtTableName.Text, txtSQLQuery.Text);
            // Every query whose table name matches exactly, case-sensitive, gets the new
            // statement; a new query is added only when none matched.
            if (null != SqlQueries)
                for (int i = 0; i < SqlQueries.Count; i++)
                {
                    // Example: with entries for A and B, saving A replaces A's statement and adds
                    // no row, while saving a adds a third entry because the match is
                    // case-sensitive.
                    if (SqlQueries[i].TableName.Equals(txtTableName.Text))
                    {
                        SqlQueries[i].TSqlStatement = txtSQLQuery.Text;
                        inserted = true;
                    }
                }

            if (!inserted)
            {
                if (SqlQueries == null)
                    SqlQueries = new List<TSqlQuery>();

                // The entry is added at the end of SqlQueries, so it shows as the last grid row.
                SqlQueries.Add(new TSqlQuery(txtTableName.Text, txtSQLQuery.Text, false));
            }

            // Rebinding is needed because a List raises no change event for the grid.
            FillGVCustomQueries(SqlQueries);
            this.pnlSQLQuery.Visible = false;
        }

        /// <summary>
        /// Clicks on the table name and statement cells do nothing here; only the Edit button
        /// column opens the panel.
        /// </summary>
        private void GridViewCustomQueries_CellClick(object sender, DataGridViewCellEventArgs e)
        {
            // Row index -1 is the header row, so header clicks are ignored.
            if (e.ColumnIndex == (int)GridViewColumnIndex.editQuery && e.RowIndex >= 0)
            {
                this.pnlSQLQuery.Visible = true;
                // The row index is used as the SqlQueries index. Saving from the panel matches by
                // table name, so changing the name there adds a new entry instead of renaming this
                // one.
                TSqlQuery item = SqlQueries[e.RowIndex];
                txtTableName.Text = item.TableName;
                txtSQLQuery.Text = item.TSqlStatement;
            }
        }

        /// <summary>
        /// Reads both text cells of the edited row, whichever cell was edited, using the column
        /// positions from GridViewColumnIndex.
        /// </summary>
        private void GridViewCustomQueries_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            string tableName = Format.ToString(gridViewCustomQueries.Rows[e.RowIndex].Cells[(int)GridViewColumnIndex.tableName].Value);
            string sqlQuery = Format.ToString(gridViewCustomQueries.Rows[e.RowIndex].Cells[(int)GridViewColumnIndex.tSqlQuery].Value);
            
                ValidateData(tableName, sqlQuery);

            // The list entry is replaced by a new TSqlQuery built from the cell text rather than
            // edited in place.
            SqlQueries[e.RowIndex] = new TSqlQuery(tableName, sqlQuery, false);
        }

        private void ValidateData(string tableName, string sqlQuery)
        {
            if (string.IsNullOrEmpty(tableName))
                return;
            if (string.IsNullOrEmpty(sqlQuery))
                return;
        }

        private void CheckQuery(string tableName, string sqlQuery)
        {
        }

        /// <summary>
        /// Checks the text currently in the panel, whether or not it has been saved with OK, and
        /// saves nothing itself.
        /// </summary>
        private void BtnTestSqlQuery_Click(object sender, EventArgs e)
        {
            // Any exception from CheckSqlQuery is reported as the check result with its message;
            // the success message appears only when no exception is thrown.
            try { 
                Engine.Inspector.CheckSqlQuery(txtSQLQuery.Text);
                MessageBox.Show(SQLDumper.UI.Resources.Language.DumpSelector_ValidCustomQuerySyntax, SQLDumper.UI.Resources.Language.Main_MessageTitle, MessageBoxButtons.OK);
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, SQLDumper.UI.Resources.Language.Main_MessageTitle, MessageBoxButtons.OK);
            }
        }
        #endregion

        #region components
        #region Dispose
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // components is disposed only on an explicit Dispose call, not from the finalizer
            // path.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion
        #endregion

        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.gd_DumpSelector = new System.Windows.Forms.GroupBox();
            this.tabSelector = new System.Windows.Forms.TabControl();
            this.tabTables = new System.Windows.Forms.TabPage();
            this.txtTop = new System.Windows.Forms.TextBox();
            this.lbTop = new System.Windows.Forms.Label();
            this.pnlColumnOption = new System.Windows.Forms.Panel();
            this.nudTableOrderId = new System.Windows.Forms.NumericUpDown();
            this.txtTableWhereClause = new System.Windows.Forms.TextBox();
            this.lbWhereClause = new System.Windows.Forms.Label();
            this.cmbTableOrderDirection = new System.Windows.Forms.ComboBox();
            this.lbOrderDirection = new System.Windows.Forms.Label();
            this.lbOrderId = new System.Windows.Forms.Label();
            this.lbColumnOptions = new System.Windows.Forms.Label();
            this.lbAvailableTables = new System.Windows.Forms.Label();
            this.lstAllTables = new System.Windows.Forms.ListBox();
            this.lstTablesSelection = new System.Windows.Forms.ListBox();
            this.chooseAllTables = new System.Windows.Forms.Button();
            this.ChooseOneTable = new System.Windows.Forms.Button();
            this.dropOneTable = new System.Windows.Forms.Button();
            this.lbTablesToDump = new System.Windows.Forms.Label();
            this.dropAllTables = new System.Windows.Forms.Button();
            this.lbColumnsToDump = new System.Windows.Forms.Label();
            this.chkColumnTableSelection = new System.Windows.Forms.CheckedListBox();
            this.tabViews = new System.Windows.Forms.TabPage();
            this.txtTopView = new System.Windows.Forms.TextBox();
            this.pnlViewColumnOption = new System.Windows.Forms.Panel();
            this.nudViewOrderId = new System.Windows.Forms.NumericUpDown();
            this.txtViewWhereClause = new System.Windows.Forms.TextBox();
            this.lbWhereClauseView = new System.Windows.Forms.Label();
            this.cmbViewOrderDirection = new System.Windows.Forms.ComboBox();
            this.lbOrderDirectionView = new System.Windows.Forms.Label();
            this.lbOrderIdView = new System.Windows.Forms.Label();
            this.lbTopView = new System.Windows.Forms.Label();
            this.lbColumnOptionView = new System.Windows.Forms.Label();
            this.lbColumnsToDumpView = new System.Windows.Forms.Label();
            this.lbViewsToDump = new System.Windows.Forms.Label();
            this.lbAvailableViews = new System.Windows.Forms.Label();
            this.chkColumnViewSelection = new System.Windows.Forms.CheckedListBox();
            this.dropAllViews = new System.Windows.Forms.Button();
            this.dropOneView = new System.Windows.Forms.Button();
            this.chooseOneView = new System.Windows.Forms.Button();
            this.chooseAllViews = new System.Windows.Forms.Button();
            this.lstViewsSelection = new System.Windows.Forms.ListBox();
            this.lstAllViews = new System.Windows.Forms.ListBox();
            this.tabCustomQueries = new System.Windows.Forms.TabPage();
            this.pnlSQLQuery = new System.Windows.Forms.Panel();
            this.btnTestSqlQuery = new System.Windows.Forms.Button();
            this.btnNewQueryOk = new System.Windows.Forms.Button();
            this.btnSQLQueryCancel = new System.Windows.Forms.Button();
            this.txtSQLQuery = new System.Windows.Forms.TextBox();
            this.txtTableName = new System.Windows.Forms.TextBox();
            this.lbSQLQuery = new System.Windows.Forms.Label();
            this.lbTableName = new System.Windows.Forms.Label();
            this.btnDelRow = new System.Windows.Forms.Button();
            this.btnAddRow = new System.Windows.Forms.Button();
            this.gridViewCustomQueries = new System.Windows.Forms.DataGridView();
            this.gd_DumpSelector.SuspendLayout();
            this.tabSelector.SuspendLayout();
            this.tabTables.SuspendLayout();
            this.pnlColumnOption.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nudTableOrderId)).BeginInit();
            this.tabViews.SuspendLayout();
            this.pnlViewColumnOption.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nudViewOrderId)).BeginInit();
            this.tabCustomQueries.SuspendLayout();
            this.pnlSQLQuery.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.gridViewCustomQueries)).BeginInit();
            this.SuspendLayout();
            // 
            // gd_DumpSelector
            // 
            this.gd_DumpSelector.Controls.Add(this.tabSelector);
            this.gd_DumpSelector.Location = new System.Drawing.Point(3, 3);
            this.gd_DumpSelector.Name = "gd_DumpSelector";
            this.gd_DumpSelector.Size = new System.Drawing.Size(800, 182);
            this.gd_DumpSelector.TabIndex = 2;
            this.gd_DumpSelector.TabStop = false;
            this.gd_DumpSelector.Text = "Dump Object Selection";
            // 
            // tabSelector
            // 
            this.tabSelector.Controls.Add(this.tabTables);
            this.tabSelector.Controls.Add(this.tabViews);
            this.tabSelector.Controls.Add(this.tabCustomQueries);
            this.tabSelector.Location = new System.Drawing.Point(6, 19);
            this.tabSelector.Name = "tabSelector";
            this.tabSelector.SelectedIndex = 0;
            this.tabSelector.Size = new System.Drawing.Size(788, 157);
            this.tabSelector.TabIndex = 3;
            // 
            // tabTables
            // 
            this.tabTables.BackColor = System.Drawing.SystemColors.Control;
            this.tabTables.Controls.Add(this.txtTop);
            this.tabTables.Controls.Add(this.lbTop);
            this.tabTables.Controls.Add(this.pnlColumnOption);
            this.tabTables.Controls.Add(this.lbColumnOptions);
            this.tabTables.Controls.Add(this.lbAvailableTables);
            this.tabTables.Controls.Add(this.lstAllTables);
            this.tabTables.Controls.Add(this.lstTablesSelection);
            this.tabTables.Controls.Add(this.chooseAllTables);
            this.tabTables.Controls.Add(this.ChooseOneTable);
            this.tabTables.Controls.Add(this.dropOneTable);
            this.tabTables.Controls.Add(this.lbTablesToDump);
            this.tabTables.Controls.Add(this.dropAllTables);
            this.tabTables.Controls.Add(this.lbColumnsToDump);
            this.tabTables.Controls.Add(this.chkColumnTableSelection);
            this.tabTables.Location = new System.Drawing.Point(4, 22);
            this.tabTables.Name = "tabTables";
            this.tabTables.Padding = new System.Windows.Forms.Padding(3);
            this.tabTables.Size = new System.Drawing.Size(780, 131);
            this.tabTables.TabIndex = 0;
            this.tabTables.Text = "tables";
            // 
            // txtTop
            // 
            this.txtTop.Location = new System.Drawing.Point(548, 105);
            this.txtTop.Name = "txtTop";
            this.txtTop.Size = new System.Drawing.Size(61, 20);
            this.txtTop.TabIndex = 7;
            this.txtTop.LostFocus += new System.EventHandler(this.TxtTop_LostFocus);
            // 
            // lbTop
            // 
            this.lbTop.Location = new System.Drawing.Point(432, 108);
            this.lbTop.Name = "lbTop";
            this.lbTop.Size = new System.Drawing.Size(110, 13);
            this.lbTop.TabIndex = 6;
            this.lbTop.Text = "TOP value";
            this.lbTop.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // pnlColumnOption
            // 
            this.pnlColumnOption.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.pnlColumnOption.Controls.Add(this.nudTableOrderId);
            this.pnlColumnOption.Controls.Add(this.txtTableWhereClause);
            this.pnlColumnOption.Controls.Add(this.lbWhereClause);
            this.pnlColumnOption.Controls.Add(this.cmbTableOrderDirection);
            this.pnlColumnOption.Controls.Add(this.lbOrderDirection);
            this.pnlColumnOption.Controls.Add(this.lbOrderId);
            this.pnlColumnOption.Location = new System.Drawing.Point(621, 16);
            this.pnlColumnOption.Name = "pnlColumnOption";
            this.pnlColumnOption.Size = new System.Drawing.Size(153, 109);
            this.pnlColumnOption.TabIndex = 22;
            // 
            // nudTableOrderId
            // 
            this.nudTableOrderId.Location = new System.Drawing.Point(87, 62);
            this.nudTableOrderId.Name = "nudTableOrderId";
            this.nudTableOrderId.Size = new System.Drawing.Size(61, 20);
            this.nudTableOrderId.TabIndex = 5;
            this.nudTableOrderId.ValueChanged += new System.EventHandler(this.NudTableOrderId_ValueChanged);
            // 
            // txtTableWhereClause
            // 
            this.txtTableWhereClause.Location = new System.Drawing.Point(3, 23);
            this.txtTableWhereClause.Multiline = true;
            this.txtTableWhereClause.Name = "txtTableWhereClause";
            this.txtTableWhereClause.Size = new System.Drawing.Size(145, 36);
            this.txtTableWhereClause.TabIndex = 4;
            this.txtTableWhereClause.LostFocus += new System.EventHandler(this.TxtTableWhereClause_LostFocus);
            // 
            // lbWhereClause
            // 
            this.lbWhereClause.AutoSize = true;
            this.lbWhereClause.Location = new System.Drawing.Point(0, 6);
            this.lbWhereClause.Name = "lbWhereClause";
            this.lbWhereClause.Size = new System.Drawing.Size(74, 13);
            this.lbWhereClause.TabIndex = 3;
            this.lbWhereClause.Text = "Where Clause";
            // 
            // cmbTableOrderDirection
            // 
            this.cmbTableOrderDirection.FormattingEnabled = true;
            this.cmbTableOrderDirection.Location = new System.Drawing.Point(87, 85);
            this.cmbTableOrderDirection.Name = "cmbTableOrderDirection";
            this.cmbTableOrderDirection.Size = new System.Drawing.Size(61, 21);
            this.cmbTableOrderDirection.TabIndex = 2;
            this.cmbTableOrderDirection.SelectedIndexChanged += new System.EventHandler(this.CmbTableOrderDirection_SelectedIndexChanged);
            // 
            // lbOrderDirection
            // 
            this.lbOrderDirection.AutoSize = true;
            this.lbOrderDirection.Location = new System.Drawing.Point(0, 88);
            this.lbOrderDirection.Name = "lbOrderDirection";
            this.lbOrderDirection.Size = new System.Drawing.Size(78, 13);
            this.lbOrderDirection.TabIndex = 1;
            this.lbOrderDirection.Text = "Order Direction";
            // 
            // lbOrderId
            // 
            this.lbOrderId.AutoSize = true;
            this.lbOrderId.Location = new System.Drawing.Point(0, 65);
            this.lbOrderId.Name = "lbOrderId";
            this.lbOrderId.Size = new System.Drawing.Size(45, 13);
            this.lbOrderId.TabIndex = 0;
            this.lbOrderId.Text = "Order Id";
            // 
            // lbColumnOptions
            // 
            this.lbColumnOptions.AutoSize = true;
            this.lbColumnOptions.Location = new System.Drawing.Point(623, 1);
            this.lbColumnOptions.Name = "lbColumnOptions";
            this.lbColumnOptions.Size = new System.Drawing.Size(79, 13);
            this.lbColumnOptions.TabIndex = 21;
            this.lbColumnOptions.Text = "Column options";
            // 
            // lbAvailableTables
            // 
            this.lbAvailableTables.AutoSize = true;
            this.lbAvailableTables.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbAvailableTables.Location = new System.Drawing.Point(9, 1);
            this.lbAvailableTables.Name = "lbAvailableTables";
            this.lbAvailableTables.Size = new System.Drawing.Size(81, 13);
            this.lbAvailableTables.TabIndex = 18;
            this.lbAvailableTables.Text = "Available tables";
            // 
            // lstAllTables
            // 
            this.lstAllTables.FormattingEnabled = true;
            this.lstAllTables.HorizontalScrollbar = true;
            this.lstAllTables.Location = new System.Drawing.Point(7, 16);
            this.lstAllTables.Name = "lstAllTables";
            this.lstAllTables.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            this.lstAllTables.Size = new System.Drawing.Size(178, 108);
            this.lstAllTables.Sorted = true;
            this.lstAllTables.TabIndex = 11;
            // 
            // lstTablesSelection
            // 
            this.lstTablesSelection.FormattingEnabled = true;
            this.lstTablesSelection.HorizontalScrollbar = true;
            this.lstTablesSelection.Location = new System.Drawing.Point(241, 16);
            this.lstTablesSelection.Name = "lstTablesSelection";
            this.lstTablesSelection.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            this.lstTablesSelection.Size = new System.Drawing.Size(178, 108);
            this.lstTablesSelection.Sorted = true;
            this.lstTablesSelection.TabIndex = 12;
            this.lstTablesSelection.SelectedIndexChanged += new System.EventHandler(this.LstTablesSelection_SelectedIndexChanged);
            // 
            // chooseAllTables
            // 
            this.chooseAllTables.Location = new System.Drawing.Point(197, 16);
            this.chooseAllTables.Name = "chooseAllTables";
            this.chooseAllTables.Size = new System.Drawing.Size(34, 22);
            this.chooseAllTables.TabIndex = 13;
            this.chooseAllTables.Text = "==>";
            this.chooseAllTables.UseVisualStyleBackColor = true;
            this.chooseAllTables.Click += new System.EventHandler(this.ChooseAllTables_Click);
            // 
            // ChooseOneTable
            // 
            this.ChooseOneTable.Location = new System.Drawing.Point(197, 44);
            this.ChooseOneTable.Name = "ChooseOneTable";
            this.ChooseOneTable.Size = new System.Drawing.Size(34, 22);
            this.ChooseOneTable.TabIndex = 14;
            this.ChooseOneTable.Text = ">";
            this.ChooseOneTable.UseVisualStyleBackColor = true;
            this.ChooseOneTable.Click += new System.EventHandler(this.ChooseOneTable_Click);
            // 
            // dropOneTable
            // 
            this.dropOneTable.Location = new System.Drawing.Point(197, 73);
            this.dropOneTable.Name = "dropOneTable";
            this.dropOneTable.Size = new System.Drawing.Size(34, 22);
            this.dropOneTable.TabIndex = 15;
            this.dropOneTable.Text = "<";
            this.dropOneTable.UseVisualStyleBackColor = true;
            this.dropOneTable.Click += new System.EventHandler(this.DropOneTable_Click);
            // 
            // lbTablesToDump
            // 
            this.lbTablesToDump.AutoSize = true;
            this.lbTablesToDump.Location = new System.Drawing.Point(238, 1);
            this.lbTablesToDump.Name = "lbTablesToDump";
            this.lbTablesToDump.Size = new System.Drawing.Size(76, 13);
            this.lbTablesToDump.TabIndex = 20;
            this.lbTablesToDump.Text = "tables to dump";
            // 
            // dropAllTables
            // 
            this.dropAllTables.Location = new System.Drawing.Point(197, 102);
            this.dropAllTables.Name = "dropAllTables";
            this.dropAllTables.Size = new System.Drawing.Size(34, 22);
            this.dropAllTables.TabIndex = 16;
            this.dropAllTables.Text = "<==";
            this.dropAllTables.UseVisualStyleBackColor = true;
            this.dropAllTables.Click += new System.EventHandler(this.DropAllTables_Click);
            // 
            // lbColumnsToDump
            // 
            this.lbColumnsToDump.AutoSize = true;
            this.lbColumnsToDump.Location = new System.Drawing.Point(434, 1);
            this.lbColumnsToDump.Name = "lbColumnsToDump";
            this.lbColumnsToDump.Size = new System.Drawing.Size(88, 13);
            this.lbColumnsToDump.TabIndex = 19;
            this.lbColumnsToDump.Text = "Columns to dump";
            // 
            // chkColumnTableSelection
            // 
            this.chkColumnTableSelection.FormattingEnabled = true;
            this.chkColumnTableSelection.HorizontalScrollbar = true;
            this.chkColumnTableSelection.Location = new System.Drawing.Point(432, 16);
            this.chkColumnTableSelection.Name = "chkColumnTableSelection";
            this.chkColumnTableSelection.Size = new System.Drawing.Size(177, 79);
            this.chkColumnTableSelection.TabIndex = 17;
            this.chkColumnTableSelection.SelectedIndexChanged += new System.EventHandler(this.chkColumnTableSelection_SelectedIndexChanged);
            this.chkColumnTableSelection.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.chkColumnTableSelection_ItemCheck);
            // 
            // tabViews
            // 
            this.tabViews.BackColor = System.Drawing.SystemColors.Control;
            this.tabViews.Controls.Add(this.txtTopView);
            this.tabViews.Controls.Add(this.pnlViewColumnOption);
            this.tabViews.Controls.Add(this.lbTopView);
            this.tabViews.Controls.Add(this.lbColumnOptionView);
            this.tabViews.Controls.Add(this.lbColumnsToDumpView);
            this.tabViews.Controls.Add(this.lbViewsToDump);
            this.tabViews.Controls.Add(this.lbAvailableViews);
            this.tabViews.Controls.Add(this.chkColumnViewSelection);
            this.tabViews.Controls.Add(this.dropAllViews);
            this.tabViews.Controls.Add(this.dropOneView);
            this.tabViews.Controls.Add(this.chooseOneView);
            this.tabViews.Controls.Add(this.chooseAllViews);
            this.tabViews.Controls.Add(this.lstViewsSelection);
            this.tabViews.Controls.Add(this.lstAllViews);
            this.tabViews.Location = new System.Drawing.Point(4, 22);
            this.tabViews.Name = "tabViews";
            this.tabViews.Padding = new System.Windows.Forms.Padding(3);
            this.tabViews.Size = new System.Drawing.Size(780, 131);
            this.tabViews.TabIndex = 1;
            this.tabViews.Text = "views";
            // 
            // txtTopView
            // 
            this.txtTopView.Location = new System.Drawing.Point(548, 105);
            this.txtTopView.Name = "txtTopView";
            this.txtTopView.Size = new System.Drawing.Size(61, 20);
            this.txtTopView.TabIndex = 9;
            this.txtTopView.LostFocus += new System.EventHandler(this.TxtTopView_LostFocus);
            // 
            // pnlViewColumnOption
            // 
            this.pnlViewColumnOption.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.pnlViewColumnOption.Controls.Add(this.nudViewOrderId);
            this.pnlViewColumnOption.Controls.Add(this.txtViewWhereClause);
            this.pnlViewColumnOption.Controls.Add(this.lbWhereClauseView);
            this.pnlViewColumnOption.Controls.Add(this.cmbViewOrderDirection);
            this.pnlViewColumnOption.Controls.Add(this.lbOrderDirectionView);
            this.pnlViewColumnOption.Controls.Add(this.lbOrderIdView);
            this.pnlViewColumnOption.Location = new System.Drawing.Point(621, 16);
            this.pnlViewColumnOption.Name = "pnlViewColumnOption";
            this.pnlViewColumnOption.Size = new System.Drawing.Size(153, 109);
            this.pnlViewColumnOption.TabIndex = 28;
            // 
            // nudViewOrderId
            // 
            this.nudViewOrderId.Location = new System.Drawing.Point(87, 62);
            this.nudViewOrderId.Name = "nudViewOrderId";
            this.nudViewOrderId.Size = new System.Drawing.Size(61, 20);
            this.nudViewOrderId.TabIndex = 5;
            this.nudViewOrderId.ValueChanged += new System.EventHandler(this.NudViewOrderId_ValueChanged);
            // 
            // txtViewWhereClause
            // 
            this.txtViewWhereClause.Location = new System.Drawing.Point(3, 23);
            this.txtViewWhereClause.Multiline = true;
            this.txtViewWhereClause.Name = "txtViewWhereClause";
            this.txtViewWhereClause.Size = new System.Drawing.Size(145, 36);
            this.txtViewWhereClause.TabIndex = 4;
            this.txtViewWhereClause.LostFocus += new System.EventHandler(this.TxtViewWhereClause_LostFocus);
            // 
            // lbWhereClauseView
            // 
            this.lbWhereClauseView.AutoSize = true;
            this.lbWhereClauseView.Location = new System.Drawing.Point(0, 6);
            this.lbWhereClauseView.Name = "lbWhereClauseView";
            this.lbWhereClauseView.Size = new System.Drawing.Size(74, 13);
            this.lbWhereClauseView.TabIndex = 3;
            this.lbWhereClauseView.Text = "Where Clause";
            // 
            // cmbViewOrderDirection
            // 
            this.cmbViewOrderDirection.FormattingEnabled = true;
            this.cmbViewOrderDirection.Location = new System.Drawing.Point(87, 85);
            this.cmbViewOrderDirection.Name = "cmbViewOrderDirection";
            this.cmbViewOrderDirection.Size = new System.Drawing.Size(61, 21);
            this.cmbViewOrderDirection.TabIndex = 2;
            this.cmbViewOrderDirection.SelectedIndexChanged += new System.EventHandler(this.CmbViewOrderDirection_SelectedIndexChanged);
            // 
            // lbOrderDirectionView
            // 
            this.lbOrderDirectionView.AutoSize = true;
            this.lbOrderDirectionView.Location = new System.Drawing.Point(0, 88);
            this.lbOrderDirectionView.Name = "lbOrderDirectionView";
            this.lbOrderDirectionView.Size = new System.Drawing.Size(78, 13);
            this.lbOrderDirectionView.TabIndex = 1;
            this.lbOrderDirectionView.Text = "Order Direction";
            // 
            // lbOrderIdView
            // 
            this.lbOrderIdView.AutoSize = true;
            this.lbOrderIdView.Location = new System.Drawing.Point(0, 65);
            this.lbOrderIdView.Name = "lbOrderIdView";
            this.lbOrderIdView.Size = new System.Drawing.Size(45, 13);
            this.lbOrderIdView.TabIndex = 0;
            this.lbOrderIdView.Text = "Order Id";
            // 
            // lbTopView
            // 
            this.lbTopView.Location = new System.Drawing.Point(432, 108);
            this.lbTopView.Name = "lbTopView";
            this.lbTopView.Size = new System.Drawing.Size(110, 13);
            this.lbTopView.TabIndex = 8;
            this.lbTopView.Text = "TOP value";
            this.lbTopView.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lbColumnOptionView
            // 
            this.lbColumnOptionView.AutoSize = true;
            this.lbColumnOptionView.Location = new System.Drawing.Point(623, 1);
            this.lbColumnOptionView.Name = "lbColumnOptionView";
            this.lbColumnOptionView.Size = new System.Drawing.Size(79, 13);
            this.lbColumnOptionView.TabIndex = 27;
            this.lbColumnOptionView.Text = "Column options";
            // 
            // lbColumnsToDumpView
            // 
            this.lbColumnsToDumpView.AutoSize = true;
            this.lbColumnsToDumpView.Location = new System.Drawing.Point(434, 1);
            this.lbColumnsToDumpView.Name = "lbColumnsToDumpView";
            this.lbColumnsToDumpView.Size = new System.Drawing.Size(88, 13);
            this.lbColumnsToDumpView.TabIndex = 26;
            this.lbColumnsToDumpView.Text = "Columns to dump";
            // 
            // lbViewsToDump
            // 
            this.lbViewsToDump.AutoSize = true;
            this.lbViewsToDump.Location = new System.Drawing.Point(238, 1);
            this.lbViewsToDump.Name = "lbViewsToDump";
            this.lbViewsToDump.Size = new System.Drawing.Size(75, 13);
            this.lbViewsToDump.TabIndex = 25;
            this.lbViewsToDump.Text = "views to dump";
            // 
            // lbAvailableViews
            // 
            this.lbAvailableViews.AutoSize = true;
            this.lbAvailableViews.Location = new System.Drawing.Point(9, 1);
            this.lbAvailableViews.Name = "lbAvailableViews";
            this.lbAvailableViews.Size = new System.Drawing.Size(80, 13);
            this.lbAvailableViews.TabIndex = 24;
            this.lbAvailableViews.Text = "Available views";
            // 
            // chkColumnViewSelection
            // 
            this.chkColumnViewSelection.FormattingEnabled = true;
            this.chkColumnViewSelection.HorizontalScrollbar = true;
            this.chkColumnViewSelection.Location = new System.Drawing.Point(432, 16);
            this.chkColumnViewSelection.Name = "chkColumnViewSelection";
            this.chkColumnViewSelection.Size = new System.Drawing.Size(177, 79);
            this.chkColumnViewSelection.TabIndex = 23;
            this.chkColumnViewSelection.SelectedIndexChanged += new System.EventHandler(this.chkColumnViewSelection_SelectedIndexChanged);
            this.chkColumnViewSelection.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.chkColumnViewSelection_ItemCheck);
            // 
            // dropAllViews
            // 
            this.dropAllViews.Location = new System.Drawing.Point(197, 102);
            this.dropAllViews.Name = "dropAllViews";
            this.dropAllViews.Size = new System.Drawing.Size(34, 22);
            this.dropAllViews.TabIndex = 22;
            this.dropAllViews.Text = "<==";
            this.dropAllViews.UseVisualStyleBackColor = true;
            this.dropAllViews.Click += new System.EventHandler(this.DropAllViews_Click);
            // 
            // dropOneView
            // 
            this.dropOneView.Location = new System.Drawing.Point(197, 73);
            this.dropOneView.Name = "dropOneView";
            this.dropOneView.Size = new System.Drawing.Size(34, 22);
            this.dropOneView.TabIndex = 21;
            this.dropOneView.Text = "<";
            this.dropOneView.UseVisualStyleBackColor = true;
            this.dropOneView.Click += new System.EventHandler(this.DropOneView_Click);
            // 
            // chooseOneView
            // 
            this.chooseOneView.Location = new System.Drawing.Point(197, 44);
            this.chooseOneView.Name = "chooseOneView";
            this.chooseOneView.Size = new System.Drawing.Size(34, 22);
            this.chooseOneView.TabIndex = 20;
            this.chooseOneView.Text = ">";
            this.chooseOneView.UseVisualStyleBackColor = true;
            this.chooseOneView.Click += new System.EventHandler(this.ChooseOneView_Click);
            // 
            // chooseAllViews
            // 
            this.chooseAllViews.Location = new System.Drawing.Point(197, 16);
            this.chooseAllViews.Name = "chooseAllViews";
            this.chooseAllViews.Size = new System.Drawing.Size(34, 22);
            this.chooseAllViews.TabIndex = 19;
            this.chooseAllViews.Text = "==>";
            this.chooseAllViews.UseVisualStyleBackColor = true;
            this.chooseAllViews.Click += new System.EventHandler(this.ChooseAllViews_Click);
            // 
            // lstViewsSelection
            // 
            this.lstViewsSelection.FormattingEnabled = true;
            this.lstViewsSelection.HorizontalScrollbar = true;
            this.lstViewsSelection.Location = new System.Drawing.Point(241, 16);
            this.lstViewsSelection.Name = "lstViewsSelection";
            this.lstViewsSelection.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            this.lstViewsSelection.Size = new System.Drawing.Size(178, 108);
            this.lstViewsSelection.Sorted = true;
            this.lstViewsSelection.TabIndex = 18;
            this.lstViewsSelection.SelectedIndexChanged += new System.EventHandler(this.LstViewsSelection_SelectedIndexChanged);
            // 
            // lstAllViews
            // 
            this.lstAllViews.FormattingEnabled = true;
            this.lstAllViews.HorizontalScrollbar = true;
            this.lstAllViews.Location = new System.Drawing.Point(7, 16);
            this.lstAllViews.Name = "lstAllViews";
            this.lstAllViews.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            this.lstAllViews.Size = new System.Drawing.Size(178, 108);
            this.lstAllViews.Sorted = true;
            this.lstAllViews.TabIndex = 17;
            // 
            // tabCustomQueries
            // 
            this.tabCustomQueries.BackColor = System.Drawing.SystemColors.Control;
            this.tabCustomQueries.Controls.Add(this.pnlSQLQuery);
            this.tabCustomQueries.Controls.Add(this.btnDelRow);
            this.tabCustomQueries.Controls.Add(this.btnAddRow);
            this.tabCustomQueries.Controls.Add(this.gridViewCustomQueries);
            this.tabCustomQueries.Location = new System.Drawing.Point(4, 22);
            this.tabCustomQueries.Name = "tabCustomQueries";
            this.tabCustomQueries.Size = new System.Drawing.Size(780, 131);
            this.tabCustomQueries.TabIndex = 2;
            this.tabCustomQueries.Text = "Custom Queries";
            // 
            // pnlSQLQuery
            // 
            this.pnlSQLQuery.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.pnlSQLQuery.Controls.Add(this.btnTestSqlQuery);
            this.pnlSQLQuery.Controls.Add(this.btnNewQueryOk);
            this.pnlSQLQuery.Controls.Add(this.btnSQLQueryCancel);
            this.pnlSQLQuery.Controls.Add(this.txtSQLQuery);
            this.pnlSQLQuery.Controls.Add(this.txtTableName);
            this.pnlSQLQuery.Controls.Add(this.lbSQLQuery);
            this.pnlSQLQuery.Controls.Add(this.lbTableName);
            this.pnlSQLQuery.Location = new System.Drawing.Point(4, 4);
            this.pnlSQLQuery.Name = "pnlSQLQuery";
            this.pnlSQLQuery.Size = new System.Drawing.Size(750, 127);
            this.pnlSQLQuery.TabIndex = 3;
            this.pnlSQLQuery.Visible = false;
            // 
            // btnTestSqlQuery
            // 
            this.btnTestSqlQuery.Location = new System.Drawing.Point(656, 100);
            this.btnTestSqlQuery.Name = "btnTestSqlQuery";
            this.btnTestSqlQuery.Size = new System.Drawing.Size(75, 23);
            this.btnTestSqlQuery.TabIndex = 6;
            this.btnTestSqlQuery.Text = "Check Query";
            this.btnTestSqlQuery.UseVisualStyleBackColor = true;
            this.btnTestSqlQuery.Click += new System.EventHandler(this.BtnTestSqlQuery_Click);
            // 
            // btnNewQueryOk
            // 
            this.btnNewQueryOk.Location = new System.Drawing.Point(493, 100);
            this.btnNewQueryOk.Name = "btnNewQueryOk";
            this.btnNewQueryOk.Size = new System.Drawing.Size(75, 23);
            this.btnNewQueryOk.TabIndex = 5;
            this.btnNewQueryOk.Text = "OK";
            this.btnNewQueryOk.UseVisualStyleBackColor = true;
            this.btnNewQueryOk.Click += new System.EventHandler(this.BtnNewQueryOk_Click);
            // 
            // btnSQLQueryCancel
            // 
            this.btnSQLQueryCancel.Location = new System.Drawing.Point(574, 100);
            this.btnSQLQueryCancel.Name = "btnSQLQueryCancel";
            this.btnSQLQueryCancel.Size = new System.Drawing.Size(75, 23);
            this.btnSQLQueryCancel.TabIndex = 4;
            this.btnSQLQueryCancel.Text = "Cancel";
            this.btnSQLQueryCancel.UseVisualStyleBackColor = true;
            this.btnSQLQueryCancel.Click += new System.EventHandler(this.BtnSQLQueryCancel_Click);
            // 
            // txtSQLQuery
            // 
            this.txtSQLQuery.Location = new System.Drawing.Point(127, 27);
            this.txtSQLQuery.Multiline = true;
            this.txtSQLQuery.Name = "txtSQLQuery";
            this.txtSQLQuery.Size = new System.Drawing.Size(608, 70);
            this.txtSQLQuery.TabIndex = 3;
            // 
            // txtTableName
            // 
            this.txtTableName.Location = new System.Drawing.Point(127, 4);
            this.txtTableName.Name = "txtTableName";
            this.txtTableName.Size = new System.Drawing.Size(288, 20);
            this.txtTableName.TabIndex = 2;
            // 
            // lbSQLQuery
            // 
            this.lbSQLQuery.Location = new System.Drawing.Point(4, 29);
            this.lbSQLQuery.Name = "lbSQLQuery";
            this.lbSQLQuery.Size = new System.Drawing.Size(117, 13);
            this.lbSQLQuery.TabIndex = 1;
            this.lbSQLQuery.Text = "SQL Query";
            this.lbSQLQuery.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lbTableName
            // 
            this.lbTableName.Location = new System.Drawing.Point(4, 4);
            this.lbTableName.Name = "lbTableName";
            this.lbTableName.Size = new System.Drawing.Size(117, 13);
            this.lbTableName.TabIndex = 0;
            this.lbTableName.Text = "Table Name";
            this.lbTableName.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // btnDelRow
            // 
            this.btnDelRow.Location = new System.Drawing.Point(665, 106);
            this.btnDelRow.Name = "btnDelRow";
            this.btnDelRow.Size = new System.Drawing.Size(89, 23);
            this.btnDelRow.TabIndex = 2;
            this.btnDelRow.Text = "Delete Row";
            this.btnDelRow.UseVisualStyleBackColor = true;
            this.btnDelRow.Click += new System.EventHandler(this.BtnDelRow_Click);
            // 
            // btnAddRow
            // 
            this.btnAddRow.Location = new System.Drawing.Point(570, 106);
            this.btnAddRow.Name = "btnAddRow";
            this.btnAddRow.Size = new System.Drawing.Size(89, 23);
            this.btnAddRow.TabIndex = 1;
            this.btnAddRow.Text = "Add Row";
            this.btnAddRow.UseVisualStyleBackColor = true;
            this.btnAddRow.Click += new System.EventHandler(this.BtnAddRow_Click);
            // 
            // gridViewCustomQueries
            // 
            this.gridViewCustomQueries.AllowUserToResizeColumns = false;
            this.gridViewCustomQueries.CausesValidation = false;
            this.gridViewCustomQueries.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.gridViewCustomQueries.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically;
            this.gridViewCustomQueries.Location = new System.Drawing.Point(4, 4);
            this.gridViewCustomQueries.Name = "gridViewCustomQueries";
            this.gridViewCustomQueries.Size = new System.Drawing.Size(750, 101);
            this.gridViewCustomQueries.TabIndex = 0;
            this.gridViewCustomQueries.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.GridViewCustomQueries_CellEndEdit);
            this.gridViewCustomQueries.CellClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.GridViewCustomQueries_CellClick);
            // 
            // DumpingSelector
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.gd_DumpSelector);
            this.Margin = new System.Windows.Forms.Padding(0);
            this.Name = "DumpingSelector";
            this.Size = new System.Drawing.Size(809, 192);
            this.gd_DumpSelector.ResumeLayout(false);
            this.tabSelector.ResumeLayout(false);
            this.tabTables.ResumeLayout(false);
            this.tabTables.PerformLayout();
            this.pnlColumnOption.ResumeLayout(false);
            this.pnlColumnOption.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nudTableOrderId)).EndInit();
            this.tabViews.ResumeLayout(false);
            this.tabViews.PerformLayout();
            this.pnlViewColumnOption.ResumeLayout(false);
            this.pnlViewColumnOption.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nudViewOrderId)).EndInit();
            this.tabCustomQueries.ResumeLayout(false);
            this.pnlSQLQuery.ResumeLayout(false);
            this.pnlSQLQuery.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.gridViewCustomQueries)).EndInit();
            this.ResumeLayout(false);

        }

        /// <summary>
        /// Dispose frees this container only when it is not null.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private GroupBox gd_DumpSelector;
        private TabControl tabSelector;
        private TabPage tabTables;
        private TabPage tabViews;
        /// <summary>
        /// Controls declared internal can be reached by other code in the same assembly; the
        /// remaining fields are private.
        /// </summary>
        internal Label lbAvailableTables;
        internal ListBox lstAllTables;
        internal ListBox lstTablesSelection;
        internal System.Windows.Forms.Button chooseAllTables;
        internal System.Windows.Forms.Button ChooseOneTable;
        internal System.Windows.Forms.Button dropOneTable;
        internal Label lbTablesToDump;
        internal System.Windows.Forms.Button dropAllTables;
        internal Label lbColumnsToDump;
        internal System.Windows.Forms.CheckedListBox chkColumnTableSelection;
        internal Label lbColumnsToDumpView;
        internal Label lbViewsToDump;
        internal Label lbAvailableViews;
        internal System.Windows.Forms.CheckedListBox chkColumnViewSelection;
        internal System.Windows.Forms.Button dropAllViews;
        internal System.Windows.Forms.Button dropOneView;
        internal System.Windows.Forms.Button chooseOneView;
        internal System.Windows.Forms.Button chooseAllViews;
        internal System.Windows.Forms.ListBox lstViewsSelection;
        internal System.Windows.Forms.ListBox lstAllViews;
        private TabPage tabCustomQueries;
        private Panel pnlColumnOption;
        private Label lbColumnOptions;
        private ComboBox cmbTableOrderDirection;
        private Label lbOrderDirection;
        private Label lbOrderId;
        private TextBox txtTableWhereClause;
        private Label lbWhereClause;
        /// <summary>
        /// Its range stays at the designer defaults, which EnableColumnOptions relies on when it
        /// sets Value.
        /// </summary>
        private NumericUpDown nudTableOrderId;
        /// <summary>
        /// Its columns and data source are built in code by FillGVCustomQueries, not by the
        /// designer.
        /// </summary>
        private DataGridView gridViewCustomQueries;
        private Panel pnlViewColumnOption;
        private NumericUpDown nudViewOrderId;
        private TextBox txtViewWhereClause;
        private Label lbWhereClauseView;
        private ComboBox cmbViewOrderDirection;
        private Label lbOrderDirectionView;
        private Label lbOrderIdView;
        private Label lbColumnOptionView;
        private Button btnAddRow;
        private Button btnDelRow;
        /// <summary>
        /// Starts hidden. Add Row or an Edit click shows it, and OK or Cancel hides it again.
        /// </summary>
        private Panel pnlSQLQuery;
        private Button btnNewQueryOk;
        private Button btnSQLQueryCancel;
        private TextBox txtSQLQuery;
        private TextBox txtTableName;
        private Label lbSQLQuery;
        private Label lbTableName;
        /// <summary>
        /// Shows the Top value of the selected table, and its LostFocus handler writes the value
        /// back.
        /// </summary>
        private TextBox txtTop;
        private Label lbTop;
        private TextBox txtTopView;
        private Label lbTopView;
        private Button btnTestSqlQuery;
        #endregion
    }
}
