/*
 * Wraps a FlexCell grid in a WinForms control for editing the rows of one table through a data
 * service reached at WebUrl. Setting Table loads the field metadata into fields, builds the key
 * locator and draws the header. BindData then queries rows into the grid. Edits are tracked
 * through editingRow, bModified and a "*" in column 0, which marks rows that will be saved as
 * inserts rather than updates. A save copies a row's cells into field values (GetRowValue) and
 * sends them as an XML command, clearing the marker on success. Public row helpers take indexes
 * counted from the first data row, while grid events and internal calls use absolute grid rows.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Windows.Forms;

using FlexCell;

using pelmenex3.databaseoperation;
using pelmenex3.Common;

using System.Net;
using System.Xml;


namespace CustomControls
{
    public partial class GridInputControl : UserControl
    {
        /// <summary>
        /// Background colours for data cells. UpdateRow picks the entry whose index is the integer
        /// found in the DecideColorField column of the row, so this array and arrForeCololrs must
        /// stay the same length and in step.
        /// </summary>
        public Color[] arrBackCololrs;
        public Color[] arrForeCololrs;
        
        /// <summary>
        /// Field names whose AllowUpdate is forced to false by ResetFields. Their cells are then
        /// locked, and GetRowValue leaves them out of updates, though not out of inserts.
        /// </summary>
        public ArrayList notupdateFields = new ArrayList(new string[] { "LXBH", "BGBH", "YPPH", "YPBH",
            "YYBH", "JCCS", "JH", "XH", "YYLB", "YXMS", "CWMC",
			"YYSD1", "YYSD2", "XYRQ", "ZT", "SYDW", "DQ", "JSFS"});
        /// <summary>
        /// Field names that ResetFields hides. A sub-table editor also adds its parent key names
        /// here before setting Table, so those key columns are not shown.
        /// </summary>
        public ArrayList notshowFields = new ArrayList(new string[] { "LXBH", "BGBH", "YPPH",
            "JH", "YYLB", "YXMS", "CWMC", "XYRQ", "JCCS", "XH",
            "ZT", "SYDW", "DQ", "JSFS"});
        /// <summary>
        /// Maps a grid column index to the TableField of a Button-type cell. grid1_ButtonClick
        /// looks up the clicked column here; non-button columns give null, so the click is ignored.
        /// </summary>
        public Hashtable buttonFields = new Hashtable();
        /// <summary>
        /// Set by ResetFields when any shown or key field has the SubTable type.
        /// </summary>
        bool bShowSubPane = false;

        /// <summary>
        /// Paging arguments that are passed only to the document-based query in BindData. A
        /// pageSize of -1 is handed to the service unchanged.
        /// </summary>
        int pageIndex = 1;
        int pageSize = -1;
        /// <summary>
        /// Filled by reference by the paged query in BindData. The condition-based query leaves it
        /// untouched.
        /// </summary>
        internal int totalRecord = 0;

        /// <summary>
        /// True only while BindData assigns DataSource, so that assignment can tell an append apart
        /// from a replace.
        /// </summary>
        bool bAppendData = false;
        string url = "";
        bool bAutoSave = true;
        string strHeadFields = string.Empty;
        int _dbServiceIndex = 0;
        /// <summary>
        /// Name of the result column whose integer value selects the row colours in UpdateRow. An
        /// empty string turns colouring off.
        /// </summary>
        string _decideColorField = "JCCS";
	    /// <summary>
	    /// Grid column of the selection check box. Every use tests for a value above 0, so 0 means
	    /// there is no check-box column.
	    /// </summary>
	    int _checkBoxIndex = 0;
        bool enableEditKeys = false;
        bool showCheckBox = false;
        string sortField = string.Empty;
        string sortDir = string.Empty;
        /// <summary>
        /// globalLocator holds the filter used to query and reload the data. locator holds only the
        /// key fields of the current table, and SaveRow and DelRowFromDataBase write its key values
        /// into the XML they send.
        /// </summary>
        pelmenex3.Common.TableLocator globalLocator = null;
        pelmenex3.Common.TableLocator locator = null;
        pelmenex3.Common.TableFields fields = null;
        CancelBindRowHandler onCancelBindRow = null;
        BindRowHandler onBindRowHandler = null;
        /// <summary>
        /// Absolute grid row that has pending edits, or -1 for none. It is set by EditRow and
        /// SetCellText and consumed by LeaveRow and SaveUnsavedRecord.
        /// </summary>
        int editingRow = -1;
        bool bModified = false;
        /// <summary>
        /// Cleared around programmatic cell writes so that grid1_SetCellText does not pass them on
        /// to OnEditCell handlers.
        /// </summary>
        bool allowSendSetCellTextEvent = true;
        Cell _oldCell = null;

        private System.ComponentModel.IContainer components = null;
        private FlexCell.Grid grid1;
        private System.Windows.Forms.ToolTip toolTipAllInfo;
        private System.Windows.Forms.ContextMenuStrip contextMenuDataFilter;
        private System.Windows.Forms.ToolStripMenuItem aToolStripMenuItem;
        
                
        public GridInputControl()
        {
            // Index 0 is the default look. Values 2 to 5 of the colour field select the other
            // pairs, for example 4 gives yellow cells with red text.
            arrBackCololrs = new Color[]{ Color.White, //正规井
                                         Color.White,
                                         Color.Blue,  //分析井
                                         Color.Brown,
                                         Color.Yellow,
                                         Color.Blue
                                       };
            arrForeCololrs = new Color[]{ Color.Black, //正规井
                                          Color.Black,
                                          Color.White,  //分析井
                                          Color.White,
                                          Color.Red,
                                          Color.White 
                                        };

            InitializeComponent();
        }

        /// <summary>
        /// Saves every marked row and then the row being edited. It shows one warning if any save
        /// failed and returns false in that case.
        /// </summary>
        public bool SaveUnsavedRecord()
        {
            string err = "";
            bool saved = true;
            CustomControls.DbService.TableFieldsGetter tableService = new CustomControls.DbService.TableFieldsGetter(WebUrl);           
            try
            {
                for (int row = grid1.FixedRows; row < grid1.Rows; row++)
                {
                    // The "*" marker makes the single-argument SaveRow overload choose an insert
                    // for this row.
                    if (grid1.Cell(row, 0).Text == "*")
                    {
                        // SaveRow is called before the && so that every marked row is still tried
                        // after an earlier failure. err ends up holding whatever the failing calls
                        // last wrote.
                        saved = SaveRow(tableService, row, ref err) && saved;
                        if (editingRow == row)
                        {
                            // The edited row was already saved as part of the marked rows, so it
                            // is cleared here to avoid saving it a second time below.
                            editingRow = -1;
                        }
                    }
                }
                if (editingRow >= grid1.FixedRows && editingRow < grid1.Rows)
                {
                    // An unmarked row that is still being edited is saved here as an update.
                    saved = SaveRow(tableService, editingRow, ref err) && saved;
                }
            }
            finally
            {
                if (tableService != null) tableService.Dispose();
            }
            if (!saved)
            {
                MessageBox.Show(this, "操作失败[" + err + "]", "失败", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
            return saved;
        }

        /// <summary>
        /// Copies the text of every cell, fixed rows included, into an array indexed [row, column].
        /// FillUseNamedTable uses this snapshot before it rebuilds the grid.
        /// </summary>
        public string[,] SaveCellText(GridInputControl gridControl)
        {     
            string[,] oldrows = new string[gridControl.GridHandle.Rows, gridControl.GridHandle.Cols];
            for (int i = 0; i < gridControl.GridHandle.Rows; i++)
            {
                for (int j = 0; j < gridControl.GridHandle.Cols; j++)
                {
                    oldrows[i, j] = gridControl.GridHandle.Cell(i, j).Text;
                }
            }
            return oldrows;
        }

        /// <summary>
        /// Searches the snapshot for a row whose key cells equal the key cells of grid row
        /// rowIndex. On the first match it copies the old shown non-key texts back into that row
        /// and clears its "*" marker, so a reloaded row keeps earlier edits and counts as saved.
        /// With no match the row stays marked for insert.
        /// </summary>
        public void FindRow(GridInputControl gridControl, int rowIndex, String[,] values, TableFields tfs)
        {
            for (int i = values.GetLowerBound(0); i <= values.GetUpperBound(0); i++)
            {
                bool bMatch = true;

                for (int j = 0; j < tfs.Fields.Count; j++)
                {
                    TableField tf = tfs.Fields[j];
                    if (tf.IsKey)
                    {
                        Cell cell = gridControl.GridHandle.Cell(rowIndex, tf.ColumnIndex);
                        if (cell.Text != values[i, tf.ColumnIndex])
                        {
                            bMatch = false;
                            break;
                        }
                    }
                }

                if (bMatch)
                {
                    // update the valies...
                    for (int j = 0; j < tfs.Fields.Count; j++)
                    {
                        TableField tf = tfs.Fields[j];
                        if (tf.IsShow && !tf.IsKey)
                        {
                            Cell cell = gridControl.GridHandle.Cell(rowIndex, tf.ColumnIndex);
                            cell.Text = values[i, tf.ColumnIndex];
                        }
                    }
                    gridControl.GridHandle.Cell(rowIndex, 0).Text = "";
                    return;
                }
            }
        }

        /// <summary>
        /// Rebuilds gridControl from the first table of ds. Every new row is marked "*" so it will
        /// be inserted. Shown and key fields become cells, and a key that is missing or empty falls
        /// back to the same-named key value in tl. Hidden fields only receive tf.Value, so after
        /// the loop they hold the last row's values. Nothing happens when ds is null.
        /// </summary>
        public void FillUseNamedTable(GridInputControl gridControl, TableLocator tl, TableFields fields, DataSet ds)
        {
            if (ds != null)
            {
                string[,] oldrows = SaveCellText(gridControl);

                gridControl.buttonFields.Clear();
                bool bfirstRow = true;
                gridControl.GridHandle.AutoRedraw = false;
                // Drops all data rows while keeping the header rows. The old texts were captured
                // just above.
                gridControl.GridHandle.Rows = gridControl.GridHandle.FixedRows;
                gridControl.allowSendSetCellTextEvent = false;
                foreach (DataRow dr in ds.Tables[0].Rows)
                {
                    gridControl.GridHandle.Rows += 1;
                    gridControl.GridHandle.Cell(gridControl.GridHandle.Rows - 1, 0).Text = "*";
                    for (int i = 0; i < fields.Fields.Count; i++)
                    {
                        TableField tf = fields.Fields[i];
                        if (tf.IsShow || tf.IsKey)
                        {
                            Cell cell = gridControl.GridHandle.Cell(gridControl.GridHandle.Rows - 1, tf.ColumnIndex);
                            cell.Text = "";
                            if (ds.Tables[0].Columns.Contains(tf.Name))
                            {
                                cell.Text = DbModifier.CovertValue((int)tf.Type, dr[tf.Name]);
                            }
                            if (tf.IsKey && cell.Text == "")
                            {
                                foreach (TableField keyField in tl.TableKeys)
                                {
                                    if (keyField.Name == tf.Name)
                                    {
                                        cell.Text = keyField.Value;
                                        break;
                                    }
                                }
                            }
                            cell.CellType = ConvertType(tf);
                            cell.Locked = !tf.AllowUpdate;

                            if (cell.CellType == CellTypeEnum.Button)
                            {
                                if (bfirstRow)
                                {
                                    // Button columns are registered from the first row only,
                                    // because every row has the same columns and a second Add with
                                    // the same key would throw.
                                    gridControl.buttonFields.Add(tf.ColumnIndex, tf);
                                }
                            }
                        }
                        else
                        {
                            if (ds.Tables[0].Columns.Contains(tf.Name))
                            {
                                tf.Value = DbModifier.CovertValue((int)tf.Type, dr[tf.Name]);
                            }
                        }
                    }
                    bfirstRow = false;
                    // Restores edited texts from the snapshot for this row, if its keys match an
                    // old row.
                    FindRow(gridControl, gridControl.GridHandle.Rows - 1, oldrows, fields);
                }

                gridControl.allowSendSetCellTextEvent = true;
                gridControl.GridHandle.AutoRedraw = true;
                gridControl.GridHandle.Refresh();
            }            
        }

        /// <summary>
        /// Appends one row built from each field's current Value. The row gets no "*" marker, so it
        /// will be saved as an update. Button columns are registered only when buttonFields is
        /// still empty.
        /// </summary>
        public void AddRow(TableFields fields)
        {
            bool bfirstRow = buttonFields.Count == 0;
            this.grid1.Rows += 1;
            allowSendSetCellTextEvent = false;
            for (int i = 0; i < fields.Fields.Count; i++)
            {
                TableField tf = fields.Fields[i];
                if (tf.IsShow || tf.IsKey)
                {
                    Cell cell = this.grid1.Cell(this.grid1.Rows - 1, tf.ColumnIndex);
                    cell.Text = tf.Value;
                    cell.CellType = ConvertType(tf);
                    cell.Locked = !tf.AllowUpdate;
                    if (cell.CellType == CellTypeEnum.Button)
                    {
                        if (bfirstRow)
                        {
                            buttonFields.Add(tf.ColumnIndex, tf);
                        }
                    }
                }
            }
            allowSendSetCellTextEvent = true;
        }

        /// <summary>
        /// Rebuilds the button-column map from every field, shown or not, using the same type
        /// mapping as the cells.
        /// </summary>
        void ResetButtonFields()
        {
            buttonFields.Clear();
            for (int i = 0; i < fields.Fields.Count; i++)
            {
                TableField tf = fields.Fields[i];
                if (ConvertType(tf) == CellTypeEnum.Button)
                {
                    buttonFields.Add(tf.ColumnIndex, tf);
                }
            }
        }

        /// <summary>
        /// Writes one DataRow into grid row row. DateTime fields use the field's format string, and
        /// other fields go through DecideCellText so combo columns show their display text. Every
        /// field, hidden ones included, takes its Value from dr, so dr must contain a column for
        /// each field name, because the DataRow indexer throws for an unknown name.
        /// </summary>
        public void UpdateRow(int row, DataRow dr)
        {
            for (int i = 0; i < fields.Fields.Count; i++)
            {
                TableField tf = fields.Fields[i];
                if (tf.IsShow || tf.IsKey)
                {
                    Cell cell = grid1.Cell(row, tf.ColumnIndex);
                    if (tf.Type == CustomFieldType.DateTime)
                    {
                        cell.Text = String.Format(tf.GetFormatString(), dr[tf.Name]);
                    }
                    else
                    {
                        cell.Text = DecideCellText(tf.ColumnIndex, DbModifier.CovertValue((int)tf.Type, dr[tf.Name]));
                    }
                    cell.CellType = ConvertType(tf);
                    int colour;
                    // Example: a colour-field value of "2" gives blue cells with white text. A
                    // value that is not an integer, or lies outside 0 to 5, leaves the colours as
                    // they were.
                    if (_decideColorField != string.Empty && dr.Table.Columns.Contains(_decideColorField)
                        && int.TryParse(dr[this._decideColorField].ToString(), out colour) && colour >= 0 && colour < arrBackCololrs.Length)
                    {
                        cell.BackColor = this.arrBackCololrs[colour];
                        cell.ForeColor = this.arrForeCololrs[colour];
                    }
                    cell.Locked = !tf.AllowUpdate;
                }
                tf.Value = DbModifier.CovertValue((int)tf.Type, dr[tf.Name]);
            }
        }

        public TableLocator CreateLocator(string table)
        {
            return new TableLocator(table);
        }

        /// <summary>
        /// Builds a key field holding the value v, which can then be added to a locator's
        /// TableKeys.
        /// </summary>
        public TableField CreateKey(string field, int len, string type, string v)
        {
            TableField tfield = new TableField(len, field, type);
            tfield.Value = v;
            tfield.IsKey = true;
            return tfield;
        }

        /// <summary>
        /// Returns the absolute grid row whose key cells equal the key values in dr, or -1 if no
        /// row matches. Both sides are trimmed, and DateTime keys are formatted with the field's
        /// format first, so the text matches what UpdateRow wrote into the cell.
        /// </summary>
        public int FindRow(DataRow dr)
        {
            for (int i = this.grid1.FixedRows; i < this.grid1.Rows; i++)
            {
                bool bMatch = true;
                foreach (TableField tf in fields)
                {
                    if (tf.IsKey)
                    {
                        string value;
                        if (tf.Type == CustomFieldType.DateTime)
                        {
                            value = String.Format(tf.GetFormatString(), dr[tf.Name]);
                        }
                        else
                        {
                            value = dr[tf.Name].ToString().Trim();
                        }
                        if (value != this.grid1.Cell(i, tf.ColumnIndex).Text.Trim())
                        {
                            bMatch = false;
                            break;
                        }
                    }
                }
                if (bMatch)
                    return i;
            }
            return -1;
        }

        /// <summary>
        /// Queries the rows described by globalLocator and assigns them to DataSource. The locator
        /// and sort arguments are kept for ReloadData. Returns false on an empty result, which also
        /// clears the grid unless bAppend is set.
        /// </summary>
        public bool BindData(TableLocator globalLocator, string orderfield, string orderdir, bool bAppend)
        {
            CustomControls.DbService.TableFieldsGetter tableService = new CustomControls.DbService.TableFieldsGetter(WebUrl);

            try
            {
                this.globalLocator = globalLocator;
                this.sortField = orderfield;
                this.sortDir = orderdir;
                DataSet ds;
                // With no free-text condition, the key values are sent as an XML select together
                // with the paging and sort arguments. Otherwise a SQL text is assembled from the
                // locator's parts, without paging.
                if (globalLocator.Condition == string.Empty)
                {
                    ds = tableService.GetDataSetByDoc(globalLocator.TableKeys.GetXml(TableOptionType.TableSelect, TableFields.XmlType.Table_Datetimes, pageIndex, pageSize), orderfield, orderdir, ref totalRecord);
                }
                else
                {
                    ds = tableService.GetDataSet(string.Format("select {1} from {0} {2} {3} {4}", globalLocator.TableName, globalLocator.Fields, globalLocator.Condition, globalLocator.GroupBy, globalLocator.OrderBy));
                }
                // The data set is disposed after binding. A null ds is allowed by using, and the
                // null check just below handles it.
                using (ds)
                {
                    if (ds == null
                        || ds.Tables.Count == 0
                        || ds.Tables[0].Rows.Count == 0)
                    {
                        if (!bAppend)
                        {
                            this.buttonFields.Clear();
                            this.grid1.Rows = this.grid1.FixedRows;
                        }
                        return false;
                    }
                    bAppendData = bAppend;
                    this.DataSource = ds;
                    bAppendData = false;
                    return true;
                }
            }
            finally
            {
                if (tableService != null) tableService.Dispose();
            }
        }

        /// <summary>
        /// Repeats the last BindData as a full replace. It does nothing and returns false until a
        /// locator, a sort field and a sort direction have all been set.
        /// </summary>
        public bool ReloadData()
        {
            if (globalLocator != null && sortField != string.Empty && sortDir != string.Empty)
            {
                return BindData(globalLocator, sortField, sortDir, false);
            }
            return false;
        }

        /// <summary>
        /// Turns the field's column into a combo box and stores sb as its choice list. A non-empty
        /// choice list makes ConvertType return DefaultType for that field. Items are appended to
        /// whatever the combo already holds.
        /// </summary>
        public void SetComboValue(TableField tf, ArrayList sb)
        {
            tf.ChooseValuesList = sb;
            this.grid1.Column(tf.ColumnIndex).CellType = FlexCell.CellTypeEnum.ComboBox;
            FlexCell.ComboBox cob = this.grid1.ComboBox(tf.ColumnIndex);
            if (cob != null)
            {
                foreach (Object o in sb)
                    cob.Items.Add(o);
            }
        }
 
        #region 数据填充

        /// <summary>
        /// Applies the hide and no-update lists and the HeadFields filter to freshly loaded fields,
        /// adjusting FieldShowCount for each non-key field that ends up hidden. The Table setter
        /// calls it before the header is drawn.
        /// </summary>
        public void ResetFields()
        {
            bShowSubPane = false;
            foreach (TableField tf in fields.Fields)
            {
                if (!tf.IsShow && !tf.IsKey)
                {
                    fields.FieldShowCount--;
                }
                else
                {
                    if (notshowFields.Contains(tf.Name))
                    {
                        tf.IsShow = false;
                        if (!tf.IsKey)
                        {
                            fields.FieldShowCount--;
                        }
                    }
                    if (!tf.IsKey && tf.IsShow)
                    {
                        // HeadFields is matched with a comma on each side of the name. For
                        // example, ",A,B," keeps A and B shown and hides any other shown non-key
                        // field. An empty HeadFields keeps them all.
                        if (strHeadFields != string.Empty && !strHeadFields.Contains("," + tf.Name + ","))
                        {
                            tf.IsShow = false;
                            fields.FieldShowCount--;
                        }
                    }
                    if (notupdateFields.Contains(tf.Name))
                    {
                        tf.AllowUpdate = false;
                    }
                    if (tf.Type == CustomFieldType.SubTable)
                    {
                        bShowSubPane = true;
                    }
                }
            }
        }

        #endregion

		#region 属性 

        public bool ShowSubPane
        {
            get { return bShowSubPane; }
            set { bShowSubPane = value; }
        }

        public int PageIndex
        {
            get { return pageIndex; }
            set { pageIndex = value; }
        }

        public int PageSize
        {
            get { return pageSize; }
            set { pageSize = value; }
        }

        public int TotalRecord
        {
            get { return totalRecord; }
            set { totalRecord = value; }
        }

        public string WebUrl
        {
            get { return url; }
            set { url = value; }
        }

        public bool AutoSave
        {
            get { return bAutoSave; }
            set { bAutoSave = value; }
        }

        /// <summary>
        /// Reads and writes the update target on fields. Before Table is set it returns an empty
        /// string and ignores assignments.
        /// </summary>
        public string UpdateTable
        {
            get
            {
                if (fields != null)
                {
                    return fields.UpdateTableName;
                }
                return string.Empty;
            }
            set
            {
                if (fields != null)
                {
                    fields.UpdateTableName = value;
                }
            }
        }

        public string HeadFields
        {
            get { return strHeadFields; }
            set { strHeadFields = value; }
        }

        public int DbServiceIndex
        {
            get { return _dbServiceIndex; }
            set { _dbServiceIndex = value; }
        }

        public string DecideColorField
        {
            get { return _decideColorField; }
            set { _decideColorField = value; }
        }

        /// <summary>
        /// SetHead in the Table setter may overwrite this value, because it receives the field by
        /// reference.
        /// </summary>
        public int CheckBoxIndex
        {
            set { _checkBoxIndex = value; }
            get { return _checkBoxIndex; }
        }


        /// <summary>
        /// Assigning a new, non-empty name reloads the field metadata from the service, resets the
        /// fields, rebuilds locator and draws the header, and then raises OnTableChanged. Assigning
        /// the current name does nothing.
        /// </summary>
        public string Table
        {
            set
            {
                allowSendSetCellTextEvent = false;
                if (value != "" && (fields == null || fields.TableName != value))
                {
                    fields = new TableFields(value);
                    CustomControls.DbService.TableFieldsGetter tableService = new CustomControls.DbService.TableFieldsGetter(WebUrl);
                    try
                    {
                        DataSet dst = tableService.GetTableInfos(value, _dbServiceIndex);
                        if (fields.Init(dst))
                        {
                            ResetFields();
                            GetLocatorFromFields(fields);
                            CustomGridSetAgent gsa = new CustomGridSetAgent(this);
                            // The agent gives SetHead access to this control's grid.
                            // _checkBoxIndex is passed by reference so the check-box column chosen
                            // there is used below.
                            pelmenex3.databaseoperation.CellMapper.SetHead(locator, fields, gsa, showCheckBox, enableEditKeys, ref this._checkBoxIndex);
                            if (showCheckBox)
                            {
                                this.grid1.Column(_checkBoxIndex).CellType = FlexCell.CellTypeEnum.CheckBox;
                                // One more frozen column keeps the added check-box column in view
                                // while scrolling.
                                this.grid1.FrozenCols = this.grid1.FrozenCols + 1;
                            }
                            if (this.onTableChanged != null)
                            {
                                this.onTableChanged();
                            }
                        }
                    }
                    finally
                    {
                        if (tableService != null) tableService.Dispose();
                    }
                }
                allowSendSetCellTextEvent = true;
            }
            get
            {
                if (fields != null)
                {
                    return fields.TableName;
                }
                return string.Empty;
            }
        }

        public bool EnableEditKeys
        {
            get { return enableEditKeys; }
            set { enableEditKeys = value; }
        }

        public bool ShowCheckBox
        {
            set { showCheckBox = value; }
            get { return showCheckBox; }
        }

        public String SortField
        {
            get { return sortField; }
            set { sortField = value; }
        }

        public String SortDir
        {
            get { return sortDir; }
            set { sortDir = value; }
        }

        public TableLocator GlobalLocator
        {
            get { return globalLocator; }
            set { globalLocator = value; }
        }

        public pelmenex3.Common.TableFields Fields
        {
            get { return fields; }
        }

        public event CancelBindRowHandler OnCancelBindRow
        {
            add { onCancelBindRow += value; }
            remove { onCancelBindRow -= value; }
        }

        public event BindRowHandler OnBindRowHandler
        {
            add { onBindRowHandler += value; }
            remove { onBindRowHandler -= value; }
        }

        /// <summary>
        /// The setter replaces the grid reference only. Event handlers stay attached to the grid
        /// built in InitializeComponent.
        /// </summary>
        public Grid GridInputer
        {
            get { return grid1; }
            set { grid1 = value; }
        }

        /// <summary>
        /// Maps a field to a grid cell type. A non-empty choice list takes precedence and gives
        /// DefaultType. Memo and sub-table fields become buttons handled in grid1_ButtonClick, and
        /// Float and Double become Numeric.
        /// </summary>
        public FlexCell.CellTypeEnum ConvertType(TableField t)
        {
            if (t.ChooseValuesList != null && t.ChooseValuesList.Count > 0)
            {
                return FlexCell.CellTypeEnum.DefaultType;
            }
            switch (t.Type)
            {
                case CustomFieldType.BoolCheckBox:
                    return FlexCell.CellTypeEnum.CheckBox;
                case CustomFieldType.MemoText:
                    return FlexCell.CellTypeEnum.Button;
                case CustomFieldType.SubTable:
                    return FlexCell.CellTypeEnum.Button;
                case CustomFieldType.DateTime:
                    return FlexCell.CellTypeEnum.Text;
                case CustomFieldType.Integer:
                    return FlexCell.CellTypeEnum.Text;
                case CustomFieldType.Float:
                case CustomFieldType.Double:
                    return FlexCell.CellTypeEnum.Numeric;
                default:
                    return FlexCell.CellTypeEnum.DefaultType;
            }
        }

        #endregion

        #region 保存操作

        /// <summary>
        /// Replaces the locator field with one holding every key field of fields, and returns it.
        /// FillLocator, SaveRow and the delete methods all depend on this stored locator.
        /// </summary>
        public pelmenex3.Common.TableLocator GetLocatorFromFields(TableFields fields)
        {
            locator = new TableLocator(fields.TableName);
            locator.TableKeys.UpdateTableName = fields.UpdateTableName;
            foreach (TableField f in fields)
            {
                if (f.IsKey)
                {
                    locator.TableKeys.Add(f);
                }
            }
            return locator;
        }

        /// <summary>
        /// Sends a delete for grid row row through the caller's service object, so a batch can
        /// reuse one connection. FillLocator first copies the row's key cells into the stored
        /// locator.
        /// </summary>
        public bool DelRowFromDataBase(CustomControls.DbService.TableFieldsGetter tfg, int row, ref string err)
        {
            FillLocator(row);
            if (!tfg.DoXmlCommand(locator.TableKeys.GetXml(TableOptionType.TableDelete, TableFields.XmlType.Table_Datetimes), ref err))
            {
                return false;
            }
            return true;            
        }

        /// <summary>
        /// Same as the overload above, but it creates its own service object and disposes it
        /// afterwards.
        /// </summary>
        public bool DelRowFromDataBase(int row, ref string err)
        {
            FillLocator(row);
            CustomControls.DbService.TableFieldsGetter tfg = new CustomControls.DbService.TableFieldsGetter(WebUrl);
            try
            {
                if (!tfg.DoXmlCommand(locator.TableKeys.GetXml(TableOptionType.TableDelete, TableFields.XmlType.Table_Datetimes), ref err))
                {
                    return false;
                }
            }
            finally
            {
                if (tfg != null) tfg.Dispose();
            }
            return true;
        }

        /// <summary>
        /// Joins the cells of fields in row row, each followed by a comma, and compares the result
        /// with v plus a comma. For example, cells "1" and "x" give "1,x,", which matches v =
        /// "1,x".
        /// </summary>
        public bool CompareRecord(List<TableField> fields, string v, int row)
        {
            string strV = string.Empty;
            foreach (TableField tf in fields)
            {
                strV += grid1.Cell(row, tf.ColumnIndex).Text + ",";
            }
            return v + "," == strV;
        }

        /// <summary>
        /// Removes every data row whose cells in the fields named by field equal v, optionally
        /// deleting each one from the database first. It returns false at the first failed database
        /// delete, leaving rows already removed gone.
        /// </summary>
        public bool RemoveRows(string field, string v, bool delDatabase, ref string err)
        {
            if (this.fields != null)
            {
                List<TableField> findFields = fields.Finds(field);
                if (findFields.Count > 0)
                {
                    grid1.AutoRedraw = false;
                    // The loop walks from the bottom up, so deleting a row does not shift rows
                    // that have not been checked yet.
                    for (int i = this.grid1.Rows - 1; i >= grid1.FixedRows; i--)
                    {
                        if (CompareRecord(findFields, v, i))
                        {
                            //the row's keys are read for the database before the row goes
                            if (delDatabase)
                            {
                                if (!DelRowFromDataBase(i, ref err))
                                {
                                    grid1.AutoRedraw = true;
                                    return false;
                                }
                            }
                            else
                            {
                                bModified = true;
                            }
                            // Deleting a grid row must run on the grid's thread, so calls from
                            // other threads are marshalled with Invoke.
                            if (this.grid1.InvokeRequired == true)
                            {
                                this.grid1.Invoke(new TableChangedHandler(this.grid1.Row(i).Delete));
                            }
                            else
                            {
                                this.grid1.Row(i).Delete();
                            }
                        }
                    }
                    grid1.AutoRedraw = true;
                }
            }
            return true;
        }

        /// <summary>
        /// Clears all data rows and the button map without touching the database.
        /// </summary>
        public void DelAllRow()
        {
            buttonFields.Clear();
            grid1.Rows = grid1.FixedRows;
        }

        /// <summary>
        /// Deletes one data row. A negative row means the last grid row, otherwise the index counts
        /// from the first data row. A row marked "*" was never inserted, so it is only removed from
        /// the grid. Otherwise it is deleted from the database when delDatabase is set, or else
        /// only marks the control as modified. Returns false for an out-of-range row or a failed
        /// delete.
        /// </summary>
        public bool DelRow(int row, bool delDatabase, ref string err)
        {
            bool bSucceed = true;
            if (row < 0)
            {
                row = grid1.Rows - 1;
            }
            else
            {
                row = grid1.FixedRows + row;
            }
            if (!(grid1.Rows > row && row >= 0))
                return false;
            if (grid1.Cell(row, 0).Text != "*")
            {
                if (delDatabase)
                {
                    bSucceed = DelRowFromDataBase(row, ref err);
                }
                else
                {
                    this.bModified = true;
                }
            }
            if (bSucceed)
            {
                grid1.Row(row).Delete();
            }
            return bSucceed;
        }

        /// <summary>
        /// Focuses column 0 of a data row given relative to the first data row. An out-of-range
        /// index jumps to the last row. Example: with FixedRows 1 and Rows 5, index 2 focuses grid
        /// row 3, and index 7 focuses grid row 4.
        /// </summary>
        public void ScrollToRow(int row)
        {
            if (!(row >= 0 && row < grid1.Rows - grid1.FixedRows))
            {
                row = grid1.Rows - 1;
            }
            else
            {
                row = row + grid1.FixedRows;
            }
            if (grid1.Cols > 0)
            {
                grid1.Cell(row, 0).SetFocus();
            }
        }

		/// <summary>
		/// Inserts a new row, marked "*", at a position counted from the first data row. Cell texts
		/// come from getColumnValue, or from each field's Value when no callback is given. Empty
		/// cells stay unlocked so they can be filled in, while non-empty cells are locked if the
		/// field does not allow updates.
		/// </summary>
		public void InsertRow(int row, GetColumnValueCallback getColumnValue, object userData)
        {

            if (fields == null)
                return;
            row = grid1.FixedRows + row;
            // A position past the end grows the grid instead. Example: with Rows 3 and FixedRows
            // 1, row 5 becomes grid row 6, Rows becomes 7, and grid rows 3 to 5 are left blank and
            // unmarked.
            if (row + 1 > grid1.Rows)
            {
                grid1.Rows = row + 1;
            }
            else
            {
                grid1.InsertRow(row, 1);
            }
            grid1.Cell(row, 0).Text = "*";

            allowSendSetCellTextEvent = false;
            for (int i = 0; i < fields.Fields.Count; i++)
            {
                TableField tf = fields.Fields[i];
                if (tf.IsShow || tf.IsKey)
                {
                    Cell cell = grid1.Cell(row, tf.ColumnIndex);
                    if (getColumnValue != null)
                    {
                        cell.Text = getColumnValue(row, tf.ColumnIndex, tf, userData);
                    }
                    else
                    {
                        cell.Text = tf.Value;
                    }
                    cell.CellType = ConvertType(tf);
                    if (cell.Text != "")
                    {
                        cell.Locked = !tf.AllowUpdate;
                    }
                    else
                    {
                        cell.Locked = false;
                    }
                }
                else
                {
                    tf.Value = tf.Value;
                }
            }
            this.bModified = true;
            allowSendSetCellTextEvent = true;
        }

        /// <summary>
        /// Same as the callback overload, except that empty key cells are filled from the
        /// same-named key in globalLocator, when one is set.
        /// </summary>
        public void InsertRow(int row)
        {
            if (fields == null)
                return;
            allowSendSetCellTextEvent = false;
            row = grid1.FixedRows + row;
            if (row + 1 > grid1.Rows)
            {
                grid1.Rows = row + 1;
            }
            else
            {
                grid1.InsertRow(row, 1);
            }
            grid1.Cell(row, 0).Text = "*";

            for (int i = 0; i < fields.Fields.Count; i++)
            {
                TableField tf = fields.Fields[i];
                if (tf.IsShow || tf.IsKey)
                {
                    Cell cell = grid1.Cell(row, tf.ColumnIndex);
                    cell.Text = tf.Value;
                    if (tf.IsKey && cell.Text == "" && globalLocator != null)
                    {
                        foreach (TableField keyField in globalLocator.TableKeys)
                        {
                            if (keyField.Name == tf.Name)
                            {
                                cell.Text = keyField.Value;
                                break;
                            }
                        }
                    }
                    cell.CellType = ConvertType(tf);
                    if (cell.Text != "")
                    {
                        cell.Locked = !tf.AllowUpdate;
                    }
                    else
                    {
                        cell.Locked = false;
                    }
                }
                else
                {
                    tf.Value = tf.Value;
                }
            }
            this.bModified = true;
            allowSendSetCellTextEvent = true;
        }

        /// <summary>
        /// Appends a row after the last data row and returns its index counted from the first data
        /// row, which equals the number of data rows before the call.
        /// </summary>
        public int AppendRow(GetColumnValueCallback getColumnValue, object userData)
        {
            int row = grid1.Rows - grid1.FixedRows;
            InsertRow(row, getColumnValue, userData);
            return row;
        }

        public void AppendRow()
        {
            InsertRow(grid1.Rows - grid1.FixedRows);
        }

        /// <summary>
        /// Saves every data row as an update, markers ignored, inside one BeginModify and
        /// CommitModify session. The first failing row rolls the whole session back and returns
        /// false. A false from BeginModify also returns false, with nothing sent.
        /// </summary>
        public bool UpdateAllRow()
        {
            CustomControls.DbService.TableFieldsGetter tfg = new CustomControls.DbService.TableFieldsGetter(WebUrl);
            try
            {
                // The proxy gets a cookie container so the calls from BeginModify to CommitModify
                // can share a cookie-based session with the service.
                tfg.CookieContainer = new CookieContainer();
                if (tfg.BeginModify())
                {
                    String err = String.Empty;
                    for (int i = grid1.FixedRows; i < grid1.Rows; i++)
                    {
                        if (!SaveRow(tfg, i, TableOptionType.TableUpdate, ref err))
                        {
                            tfg.RollbackModify();
                            return false;
                        }
                    }

                    bool bResult = tfg.CommitModify();
                    if (bResult) bModified = false;
                    return bResult;
                }
            }
            finally
            {
                if (tfg != null) tfg.Dispose();
            }
            return false;
        }

        /// <summary>
        /// Replaces the stored data in one session. It deletes everything matched by
        /// globalLocator's keys, then inserts every grid row, rolling back if any step fails.
        /// Returns false when globalLocator is null or BeginModify fails.
        /// </summary>
        public bool DelAndSaveAll()
        {
            if (globalLocator != null)
            {
                CustomControls.DbService.TableFieldsGetter tfg = new CustomControls.DbService.TableFieldsGetter(WebUrl);
                try
                {
                    tfg.CookieContainer = new CookieContainer();
                    if (tfg.BeginModify())
                    {
                        String err = String.Empty;
                        globalLocator.TableKeys.UpdateTableName = this.UpdateTable;
                        XmlDocument xmldoc = globalLocator.TableKeys.GetXml(TableOptionType.TableDelete, TableFields.XmlType.Table_Datetimes);
                        if (!tfg.DoXmlCommand(xmldoc, ref err))
                        {
                            tfg.RollbackModify();
                            return false;
                        }
                        for (int i = grid1.FixedRows; i < grid1.Rows; i++)
                        {
                            if (!SaveRow(tfg, i, TableOptionType.TableInsert, ref err))
                            {
                                tfg.RollbackModify();
                                return false;
                            }
                        }

                        bool bResult = tfg.CommitModify();
                        if (bResult) bModified = false;
                        return bResult;
                    }
                }
                finally
                {
                    if (tfg != null) tfg.Dispose();
                }
            }
            return false;
        }

        /// <summary>
        /// Turns a stored value into the text a combo column displays, by finding the
        /// IFlexComboxItem that equals it. Non-combo columns, or values with no match, are returned
        /// unchanged.
        /// </summary>
        public string DecideCellText(int col, string value)
        {
            if (grid1.Column(col).CellType == FlexCell.CellTypeEnum.ComboBox)
            {
                FlexCell.ComboBox cob = grid1.ComboBox(col);
                if (cob != null)
                {
                    foreach (Object obj in cob.Items)
                    {
                        if (obj is IFlexComboxItem && ((IFlexComboxItem)obj).Equal(value))
                        {
                            return ((IFlexComboxItem)obj).GetText();
                        }
                    }
                }
            }
            return value;
        }

        /// <summary>
        /// The reverse of DecideCellText, used when saving. A combo cell's display text is mapped
        /// back to the item's value, a check-box cell becomes "1" or "0", and any other cell
        /// returns its text.
        /// </summary>
        public string DecideCellValue(FlexCell.Cell cell)
        {
            if (grid1.Column(cell.Col).CellType == FlexCell.CellTypeEnum.ComboBox)
            {
                FlexCell.ComboBox comboBox = grid1.ComboBox(cell.Col);
                if (comboBox != null)
                {
                    foreach (Object obj in comboBox.Items)
                    {
                        if (obj is IFlexComboxItem && ((IFlexComboxItem)obj).Equal(cell.Text))
                        {
                            return ((IFlexComboxItem)obj).GetValue();
                        }
                    }
                }
            }
            else if (cell.CellType == FlexCell.CellTypeEnum.CheckBox)
            {
                return cell.BooleanValue ? "1" : "0";
            }
            return cell.Text;
        }

        /// <summary>
        /// Chooses an insert for rows marked "*" and an update for all other rows.
        /// </summary>
        public bool SaveRow(CustomControls.DbService.TableFieldsGetter tfg, int row, ref string err)
        {
            string oldcellInfoTag = grid1.Cell(row, 0).Text;
            return SaveRow(tfg, row, oldcellInfoTag == "*" ? TableOptionType.TableInsert : TableOptionType.TableUpdate, ref err);
        }

        /// <summary>
        /// Copies the cells of one row, counted from the first data row (negative means the last
        /// grid row), into the field Values after each field's CheckValue accepts them. Key fields
        /// are always taken. Hidden fields are skipped, and so are non-updatable fields unless
        /// inserting. A rejected value stops the copy and reports its column in errCol. An
        /// out-of-range row returns false with errCol still -1.
        /// </summary>
        public bool GetRowValue(int row, TableOptionType optionType, out int errCol)
        {
            errCol = -1;
            if (row < 0)
            {
                row = grid1.Rows - 1;
            }
            else
            {
                row = row + grid1.FixedRows;
            }
            if (!(row >= 0 && row < grid1.Rows))
                return false;
            foreach (TableField f in fields)
            {
                if (!f.IsKey && (!f.IsShow || (!f.AllowUpdate && optionType != TableOptionType.TableInsert)))
                    continue;
                string value = DecideCellValue(grid1.Cell(row, f.ColumnIndex));
                if (f.CheckValue(value))
                {
                    f.Value = value;
                }
                else
                {
                    errCol = f.ColumnIndex;
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Builds one XML command holding the key element from locator and the field values, and
        /// sends it. On success the row's "*" marker is cleared so it counts as saved. A bad cell
        /// value selects that cell and returns false with a message in err. SaveRow passes the row
        /// relative to FixedRows because GetRowValue adds FixedRows back.
        /// </summary>
        public bool SaveRow(CustomControls.DbService.TableFieldsGetter tfg, int row, TableOptionType optionType, ref string err)
        {
            XmlDocument doc = pelmenex3.Common.DbModifier.MakeDbOptionXml(); 
            int errCol;
            // Only a failure that reports a column stops the save. An out-of-range row with errCol
            // -1 goes on with the field values it already held.
            if (!GetRowValue(row - grid1.FixedRows, optionType, out errCol) && errCol >= 0)
            {
                err = "数据输入格式有误，请重新输入";
                grid1.Range(row, errCol, row, errCol).SelectCells();
                return false;
            }
            locator.TableKeys.UpdateTableName = this.UpdateTable;
            XmlElement tableElement = locator.TableKeys.GetXml(doc, optionType, TableFields.XmlType.Table_Datetimes);
            fields.GetXml(tableElement, optionType, TableFields.XmlType.Field_Table);
            if (tfg.DoXmlCommand(doc, ref err))
            {
                grid1.Cell(row, 0).Text = "";
            }
            else
            {
                return false;
            }
            return true;
        }

        #endregion

        #region properties!!!
        /// <summary>
        /// True when the whole selection lies inside the data area, past the fixed rows and fixed
        /// columns.
        /// </summary>
        public bool IsSelectedSomeColumn
        {
            get
            {
                return (this.grid1.Selection.FirstRow >= this.grid1.FixedRows && this.grid1.Selection.LastRow < this.grid1.Rows &&
                    this.grid1.Selection.FirstCol >= this.grid1.FixedCols && this.grid1.Selection.LastCol < this.grid1.Cols);
            }
        }

        public bool HaveData
        {
            get { return grid1.Rows - grid1.FixedRows > 0; }
        }

        public bool Modified
        {
            get { return bModified; }
            set { bModified = value; }
        }
        #endregion

        #region 事件 
        /// <summary>
        /// When AutoSave is on and the row being left is the edited row, that row is saved before
        /// leaving. On failure the move is cancelled and the error is shown and copied to the
        /// clipboard. editingRow is kept in that case, so the next attempt to leave tries the save
        /// again.
        /// </summary>
        private void grid1_LeaveRow(Object Sender, FlexCell.Grid.LeaveRowEventArgs e)
        {
            if (bAutoSave)
            {
                if (editingRow >= grid1.FixedRows && editingRow == e.Row)
                {
                    string err = "";
                    CustomControls.DbService.TableFieldsGetter tfg = new CustomControls.DbService.TableFieldsGetter(WebUrl);
                    try
                    {
                        if (!SaveRow(tfg, editingRow, ref err))
                        {
                            MessageBox.Show(this, "操作失败[" + err + "]", "失败", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                            e.Cancel = true;
                            Clipboard.SetText(err);
                            return;
                        }
                    }
                    finally
                    {
                        if (tfg != null) tfg.Dispose();
                    }
                }
            }
            editingRow = -1;
        }

        /// <summary>
        /// Copies the key cells of grid row row into the stored locator, which GetLocatorFromFields
        /// rebuilds here. Returns null, and leaves locator unchanged, when no table is loaded.
        /// </summary>
        public pelmenex3.Common.TableLocator FillLocator(int row)
        {
            if (fields != null)
            {
                TableLocator tl = GetLocatorFromFields(fields);
                tl.TableKeys.UpdateTableName = fields.UpdateTableName;
                foreach (TableField f in tl.TableKeys)
                {
                    if (f.IsShow || f.IsKey)
                    {
                        f.Value = grid1.Cell(row, f.ColumnIndex).Text;
                    }
                }
                return tl;
            }
            return null;
        }

        private void grid1_EditRow(Object Sender, FlexCell.Grid.EditRowEventArgs e)
        {
            editingRow = e.Row;
            bModified = true;
        }

        /// <summary>
        /// Handles button cells through buttonFields. Memo fields open a text editor on the cell.
        /// Sub-table fields first load the row's keys into the locator, then either raise
        /// OnEditSubTable or open a nested editor bound to the child rows.
        /// </summary>
        private void grid1_ButtonClick(Object Sender, FlexCell.Grid.ButtonClickEventArgs e)
        {
            TableField tf = (TableField)buttonFields[e.Col];
            if (tf != null)
            {
                switch (tf.Type)
                {
                    case CustomFieldType.MemoText:
                        DlgMemoEditor dlgMemo = new DlgMemoEditor();
                        dlgMemo.Memo = grid1.Cell(e.Row, e.Col).Text;
                        if (dlgMemo.ShowDialog(this) == DialogResult.OK)
                        {
                            grid1.Cell(e.Row, e.Col).Text = dlgMemo.Memo;
                        }
                        break;
                    case CustomFieldType.SubTable:
                        FillLocator(e.Row);
                        if (this.onEditSubTable != null)
                        {
                            this.onEditSubTable(tf, WebUrl);
                        }
                        else
                        {
                            DlgSubTableEditor dlgSubTable;
                            dlgSubTable = new DlgSubTableEditor(tf.SubTable, WebUrl);
                            TableLocator locator = tf.SubTable.GetLocator(fields);
                            foreach (TableField f in locator.TableKeys)
                            {
                                // These names must be added before Table is set on the nested
                                // grid, because its ResetFields reads notshowFields while the
                                // table loads.
                                dlgSubTable.Grid.notshowFields.Add(f.Name);
                            }
                            dlgSubTable.Grid.Table = tf.SubTable.TableName;
                            if (!dlgSubTable.Grid.BindData(tf.SubTable.GetLocator(fields), tf.SubTable.NamedTableSortField, "ASC", false))
                            {
                                // When no child rows exist, the rows come from the named table
                                // instead. FillUseNamedTable marks them "*", so saving them
                                // inserts them as new child rows.
                                if (tf.SubTable.NamedTable != string.Empty)
                                {
                                    CustomControls.DbService.TableFieldsGetter tableService = new CustomControls.DbService.TableFieldsGetter(WebUrl);
                                    DataSet ds = tableService.GetDataSet(
                                        String.Format("select * from {0} order by {1}", tf.SubTable.NamedTable, tf.SubTable.NamedTableSortField));
                                    if (ds != null)
                                    {
                                        FillUseNamedTable(dlgSubTable.Grid, locator, dlgSubTable.Grid.Fields, ds);
                                    }
                                    tableService.Dispose();
                                }
                            }
                            dlgSubTable.ShowDialog(this);
                            dlgSubTable.Dispose();
                        }
                        break;
                }
            }
        }

        public Grid GridHandle
        {
            get { return grid1; }
        }

        /// <summary>
        /// Deletes the selected rows from the bottom up, so the indexes still to be visited do not
        /// shift. A row is removed from the grid only if it is unsaved, if database deletion is
        /// off, or if its database delete succeeds. A failed delete leaves that row in place and
        /// moves on. beforeDelRow receives the row relative to the first data row, just before it
        /// is removed.
        /// </summary>
        public void DelSelectedRow(BeforeDelRowHandler beforeDelRow, bool delFromDatabase)
        {
            string err = "";
            int bRow = grid1.Selection.FirstRow;
            int eRow = grid1.Selection.LastRow;
            grid1.AutoRedraw = false;
            CustomControls.DbService.TableFieldsGetter tfg = new CustomControls.DbService.TableFieldsGetter(WebUrl);
            try
            {
                for (int i = eRow; i >= bRow; i--)
                {
                    if (grid1.Cell(i, 0).Text == "*" || delFromDatabase == false || DelRowFromDataBase(tfg, i, ref err))
                    {
                        if (beforeDelRow != null)
                        {
                            beforeDelRow(i - grid1.FixedRows);
                        }
                        grid1.Row(i).Delete();
                    }
                }
            }
            finally
            {
                if (tfg != null) tfg.Dispose();
            }
            grid1.AutoRedraw = true;
            grid1.Refresh();
        }
        
        public pelmenex3.Common.TableField FindField(string field)
        {
            return Fields.Find(field);
        }

        /// <summary>
        /// Returns either every shown field outside column 0, or the fields of the selected
        /// columns. The selected-column walk assumes fields are listed in ascending column order. A
        /// selected column with no field, or a field out of that order, stops the matching of later
        /// columns.
        /// </summary>
        public List<TableField> GetSelectedFields(bool bSelectedAll)
        {
            List<TableField> selectedFields = new List<TableField>();
            if (fields == null)
                return selectedFields;
            if (bSelectedAll)
            {
                foreach (TableField tf in fields)
                {
                    if (tf.IsShow && tf.ColumnIndex > 0)
                    {
                        selectedFields.Add(tf);
                    }
                }
            }
            else
            {
                int bCol = grid1.Selection.FirstCol, eCol = grid1.Selection.LastCol;
                foreach (TableField tf in fields)
                {
                    if (bCol > eCol)
                        break;
                    else if (tf.ColumnIndex == bCol)
                    {
                        selectedFields.Add(tf);
                        bCol++;
                    }
                }
            }
            return selectedFields;
        }

        /// <summary>
        /// Evaluates formula on the server over the rows whose jsField value lies between the
        /// values in the first and last rows of the range, restricted to JH equal to jh. Example: a
        /// first-row value of 100 and a last-row value of 150 query rows with jsField between 100
        /// and 150. Returns the first cell of the result, or 0 if the field is missing, a bound is
        /// not numeric, or the result does not parse.
        /// </summary>
        public double CustomCalculate(string table, string jsField, string jh, TableField tf, string formula, bool bCalAll)
        {
            if (fields == null)
                return 0;
            TableField tjs = fields.Find(jsField);
            if (tjs != null)
            {
                int bRow;
                int eRow;
                if (bCalAll)
                {
                    bRow = grid1.FixedRows;
                    eRow = grid1.Rows - 1;
                }
                else
                {
                    bRow = grid1.Selection.FirstRow;
                    eRow = grid1.Selection.LastRow;
                }
                string bv = grid1.Cell(bRow, tjs.ColumnIndex).Text;
                string ev = grid1.Cell(eRow, tjs.ColumnIndex).Text;
                double bd, ed;
                if (double.TryParse(bv, out bd) && double.TryParse(ev, out ed))
                {
                    // The placeholder token in the formula is replaced with the name of the target
                    // field.
                    formula = formula.Replace("字段名", tf.Name);
                    CustomControls.DbService.TableFieldsGetter tfg = new CustomControls.DbService.TableFieldsGetter(WebUrl);
                    try
                    {
                        // Single quotes are doubled so the value stays inside the quoted literal
                        // of the query.
                        string safeJh = (jh ?? string.Empty).Replace("'", "''");
                        DataSet dsCalc = tfg.GetDataSet(String.Format(@"select {0} from {1} where {2}>={3} and {2}<={4} and JH='{5}'", formula, table, jsField, bd, ed, safeJh));
                        using (dsCalc)
                        {
                            if (dsCalc != null)
                            {
                                double tmp;
                                if (double.TryParse(dsCalc.Tables[0].Rows[0][0].ToString(), out tmp))
                                    return tmp;
                            }
                        }
                    }
                    finally
                    {
                        if (tfg != null) tfg.Dispose();
                    }
                }
            }
            return 0;
        }

        /// <summary>
        /// Computes the minimum, maximum, average or first value of column col over the selection,
        /// or over all data rows. Cells that do not parse are skipped. With no numeric cell, the
        /// minimum is double.MaxValue, the maximum is double.MinValue and the average is 0. Number
        /// returns the first row's value, which can be NaN.
        /// </summary>
        public double CalculateSelection(int col, CalculateMethod method, bool bCalAll)
        {
            double min = double.MaxValue;
            double max = double.MinValue;
            double sum = 0;
            int row, rowEnd;
            if (bCalAll)
            {
                row = grid1.FixedRows;
                rowEnd = grid1.Rows - 1;
            }
            else
            {
                row = grid1.Selection.FirstRow;
                rowEnd = grid1.Selection.LastRow;
            }
            switch (method)
            {
                case CalculateMethod.Minium:
                    for (int i = row; i <= rowEnd; i++)
                    {
                        double v = GetNumericValue(i - grid1.FixedRows, col);
                        if (!double.IsNaN(v))
                        {
                            min = Math.Min(min, v);
                        }
                    }
                    return min;
                case CalculateMethod.Maxium:
                    for (int i = row; i <= rowEnd; i++)
                    {
                        double v = GetNumericValue(i - grid1.FixedRows, col);
                        if (!double.IsNaN(v))
                        {
                            max = Math.Max(max, v);
                        }
                    }
                    return max;
                case CalculateMethod.Ave:
                    int aveCount = 0;
                    for (int i = row; i <= rowEnd; i++)
                    {
                        double v = GetNumericValue(i -grid1.FixedRows, col);
                        if (!double.IsNaN(v))
                        {
                            sum += v;
                            aveCount++;
                        }
                    }
                    if (aveCount > 0)
                        return sum / aveCount;
                    return sum;
                case CalculateMethod.Number:
                    {
                        return GetNumericValue(row - grid1.FixedRows, col);
                    }
            }
            return 0;
        }
        #endregion

        private void grid1_CellChange(Object Sender, FlexCell.Grid.CellChangeEventArgs e)
        {
            
        }

        private void grid1_CellChanging(Object Sender, FlexCell.Grid.CellChangingEventArgs e)
        {
            
        }

        /// <summary>
        /// Passes the entered row to OnEnterRow, counted from the first data row.
        /// </summary>
        private void grid1_EnterRow(Object Sender, FlexCell.Grid.EnterRowEventArgs e)
        {
            if (this.onEnterRow != null)
            {
                this.onEnterRow(e.Row - grid1.FixedRows);
            }
        }
        public bool AllowSendSetCellTextEvent
        {
            set { allowSendSetCellTextEvent = value; }
            get { return allowSendSetCellTextEvent; }
        }
        /// <summary>
        /// Records the edited row for every text change. When forwarding is on and the column is
        /// not the marker column, an OnEditCell handler receives the old text and may rewrite the
        /// new text, or cancel the change by returning false.
        /// </summary>
        private void grid1_SetCellText(Object Sender, FlexCell.Grid.SetCellTextEventArgs e)
        {
            editingRow = e.Row;
            if (allowSendSetCellTextEvent)
            {
                if (e.Col > 0)
                {
                    if (onEditCell != null)
                    {
                        string text = e.Text;
                        e.Cancel = !onEditCell(e.Row, e.Col, grid1.Cell(e.Row, e.Col).Text, ref text);
                        if (!e.Cancel)
                        {
                            e.Text = text;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Left empty, so the control paints no background of its own. The grid is docked to fill
        /// the whole area.
        /// </summary>
        protected override void OnPaintBackground(PaintEventArgs e)
        {
            
        }

        private event EditCellHandler onEditCell;

        public event EditCellHandler OnEditCell
        {
            add { onEditCell += value; }
            remove { onEditCell -= value; }
        }

        private event EnterRowHandler onEnterRow;
        public event EnterRowHandler OnEnterRow
        {
            add { onEnterRow += value; }
            remove { onEnterRow -= value; }
        }

        private event EditSubTableHandler onEditSubTable;

        public event EditSubTableHandler OnEditSubTable
        {
            add { onEditSubTable += value; }
            remove { onEditSubTable -= value; }
        }

        private event TableChangedHandler onTableChanged;

        public event TableChangedHandler OnTableChanged
        {
            add { onTableChanged += value; }
            remove { onTableChanged -= value; }
        }

        /// <summary>
        /// Checks whether the filter menu already has an item with this text, so each distinct
        /// value appears only once.
        /// </summary>
        bool ContainText(string text)
        {
            foreach (ToolStripItem item in contextMenuDataFilter.Items)
            {
                if (item.Text == text)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Rebuilds the filter menu for the clicked header column: two fixed items, then one item
        /// for each distinct cell text in that column. Each item starts checked when the first row
        /// holding that text has its check box set to "True".
        /// </summary>
        void ResetContextMenu(Cell cell)
        {
            contextMenuDataFilter.Items.Clear();
            ToolStripMenuItem itemAll = new ToolStripMenuItem("选择全部");
            itemAll.Click += new EventHandler(dataFilterMenu_Click);
            ToolStripMenuItem itemNone = new ToolStripMenuItem("取消全部");
            itemNone.Click += new EventHandler(dataFilterMenu_Click);
            contextMenuDataFilter.Items.Add(itemAll);
            contextMenuDataFilter.Items.Add(itemNone);
            for (int i = grid1.FixedRows; i < grid1.Rows; i++)
            {
                string text = grid1.Cell(i, cell.Col).Text;
                if (!ContainText(text))
                {
                    ToolStripMenuItem item = new CustomToolStripMenuItem(text, cell.Col);
                    item.Click += new EventHandler(dataFilterMenu_Click);
                    contextMenuDataFilter.Items.Add(item);
                    if (_checkBoxIndex > 0)
                    {
                        item.Checked = grid1.Cell(i, _checkBoxIndex).Text == "True";
                    }
                }
            }
        }

        /// <summary>
        /// A value item sets the check box of every row holding its text to the opposite of the
        /// item's current state. The two fixed items, told apart by their text, set or clear all
        /// rows.
        /// </summary>
        void dataFilterMenu_Click(object sender, EventArgs e)
        {
            if (sender is CustomToolStripMenuItem)
            {
                if (_checkBoxIndex > 0)
                {
                    CustomToolStripMenuItem item = (CustomToolStripMenuItem)(sender);
                    SetCheckBoxStatus(item._col, item.Text, !item.Checked);
                }
            }
            else
            {
                if (((ToolStripMenuItem)sender).Text == "选择全部")
                {
                    SetCheckBoxStatus(true);
                }
                else if (((ToolStripMenuItem)sender).Text == "取消全部")
                {
                    SetCheckBoxStatus(false);
                }
            }
        }

        /// <summary>
        /// Writes "True" or "False" as text into the check-box column, in the same form
        /// ResetContextMenu reads back.
        /// </summary>
        void SetCheckBoxStatus(int col, string text, bool b)
        {
            grid1.AutoRedraw = false;
            for (int i = grid1.FixedRows; i < grid1.Rows; i++)
            {
                if (grid1.Cell(i, col).Text == text)
                {
                    grid1.Cell(i, _checkBoxIndex).Text = b ? "True" : "False";
                }
            }
            grid1.AutoRedraw = true;
            grid1.Refresh();
        }

        void SetCheckBoxStatus(bool b)
        {
            grid1.AutoRedraw = false;
            for (int i = grid1.FixedRows; i < grid1.Rows; i++)
            {
                grid1.Cell(i, _checkBoxIndex).Text = b ? "True" : "False";
            }
            grid1.AutoRedraw = true;
            grid1.Refresh();
        }

        /// <summary>
        /// A click on a data cell is routed to the button handler, which ignores columns that are
        /// not in buttonFields. A click on one of the two matching header cells opens the value
        /// filter, but only when a check-box column exists.
        /// </summary>
        private void grid1_Click(Object Sender, EventArgs e)
        {
            Point pt = Cursor.Position;
            pt = grid1.PointToClient(pt);
            Cell cell = grid1.HitTest(pt.X, pt.Y);
            if (cell != null)
            {
                if (cell.Row >= grid1.FixedRows)
                {
                    grid1_ButtonClick(Sender, new FlexCell.Grid.ButtonClickEventArgs(cell.Row, cell.Col));
                }
                else
                {
                    if (_checkBoxIndex > 0)
                    {
                        if (cell.Text == "井号" || cell.Text == "层位")
                        {
                            ResetContextMenu(cell);
                            contextMenuDataFilter.Show(Cursor.Position); 
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Copies the selection to the clipboard. With bCopyHead, the texts of header row 0 for the
        /// selected columns are added as a first line. Example: selected columns 2 to 3 add
        /// "H2\tH3\t" and a line break before the copied data.
        /// </summary>
        public void CopySelectionToClipboard(bool bCopyHead)
        {
            if (bCopyHead)
            {
                grid1.Selection.CopyData();
                string s = Clipboard.GetText();
                if (grid1.FixedRows > 0)
                {
                    string strHead = string.Empty;
                    for (int i = grid1.Selection.FirstCol; i <= grid1.Selection.LastCol; i++)
                    {
                        strHead += grid1.Cell(0, i).Text + "\t";
                    }
                    s = strHead + "\r\n" + s;
                    Clipboard.SetText(s);
                }
            }
            else
            {
                grid1.Selection.CopyData();
            }
        }


        /// <summary>
        /// Parses a cell addressed relative to the first data row, returning NaN when the text is
        /// not a number.
        /// </summary>
        public double GetNumericValue(int row, int col)
        {
            row = grid1.FixedRows + row;
            double v;
            if (double.TryParse(grid1.Cell(row, col).Text, out v))
                return v;
            return Double.NaN;
        }

        public String GetCharValue(int row, int col)
        {
            row = GridHandle.FixedRows + row;
            return GridHandle.Cell(row, col).Text;
        }

        public int GetRowCount()
        {
            return GridHandle.Rows - GridHandle.FixedRows;
        }

        public void SetValue(int row, int col, String value)
        {
            GridHandle.Cell(GridHandle.FixedRows+row, col).Text = value;
        }

        private void grid1_MouseMove(Object Sender, MouseEventArgs e)
        {
           
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Creates the grid and the filter menu and attaches the grid event handlers above. The
        /// single design-time menu item is removed the first time ResetContextMenu clears the menu.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(GridInputControl));
            this.grid1 = new FlexCell.Grid();
            this.toolTipAllInfo = new System.Windows.Forms.ToolTip(this.components);
            this.contextMenuDataFilter = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.aToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.contextMenuDataFilter.SuspendLayout();
            this.SuspendLayout();
            // 
            // grid1
            // 
            this.grid1.CheckedImage = ((System.Drawing.Bitmap)(resources.GetObject("grid1.CheckedImage")));
            this.grid1.DefaultFont = new System.Drawing.Font("宋体", 9F);
            this.grid1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.grid1.Font = new System.Drawing.Font("宋体", 9F);
            this.grid1.Location = new System.Drawing.Point(0, 0);
            this.grid1.Name = "grid1";
            this.grid1.Size = new System.Drawing.Size(635, 382);
            this.grid1.TabIndex = 0;
            this.grid1.UncheckedImage = ((System.Drawing.Bitmap)(resources.GetObject("grid1.UncheckedImage")));
            this.grid1.ButtonClick += new FlexCell.Grid.ButtonClickEventHandler(this.grid1_ButtonClick);
            this.grid1.EditRow += new FlexCell.Grid.EditRowEventHandler(this.grid1_EditRow);
            this.grid1.EnterRow += new FlexCell.Grid.EnterRowEventHandler(this.grid1_EnterRow);
            this.grid1.MouseMove += new FlexCell.Grid.MouseMoveEventHandler(this.grid1_MouseMove);
            this.grid1.CellChange += new FlexCell.Grid.CellChangeEventHandler(this.grid1_CellChange);
            this.grid1.SetCellText += new FlexCell.Grid.SetCellTextEventHandler(this.grid1_SetCellText);
            this.grid1.LeaveRow += new FlexCell.Grid.LeaveRowEventHandler(this.grid1_LeaveRow);
            this.grid1.Click += new FlexCell.Grid.ClickEventHandler(this.grid1_Click);
            // 
            // contextMenuDataFilter
            // 
            this.contextMenuDataFilter.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.aToolStripMenuItem});
            this.contextMenuDataFilter.Name = "contextMenuDataFilter";
            this.contextMenuDataFilter.Size = new System.Drawing.Size(81, 26);
            // 
            // aToolStripMenuItem
            // 
            this.aToolStripMenuItem.Name = "aToolStripMenuItem";
            this.aToolStripMenuItem.Size = new System.Drawing.Size(80, 22);
            this.aToolStripMenuItem.Text = "a";
            // 
            // GridInputControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.grid1);
            this.Name = "GridInputControl";
            this.Size = new System.Drawing.Size(635, 382);
            this.contextMenuDataFilter.ResumeLayout(false);
            this.ResumeLayout(false);
        }
    }
}
