/*
 * Combines a text box, a button and a list box into one control whose list shows the ListValue
 * column of a SQL Server table. The Load handler opens the connection, fills the DataSet, and
 * binds the list box to the shared DataView dv. Every other step works on that view: typing sets a
 * prefix filter, and committing text with Tab, Enter or CloseListBox sets an exact filter. When
 * the exact filter finds no row, the text is inserted. Deletes go through the Delete key or a
 * right-click and remove the row from both the database and the DataSet. Opening the list resizes
 * the whole control, and with ListBoxUp set it also moves the control up; each closing path undoes
 * that shift.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Data.SqlClient;
using System.Data.OleDb;
using System.Text;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace CustomControls
{
	/// <summary>
	/// The CustomComboBox control offers a text box with a drop-down list whose values are
	/// read from, added to and deleted from the ListValue column of a database table.
	/// </summary>
    [Designer(typeof(CustomComboBoxDesigner))]
	public class CustomComboBox : System.Windows.Forms.UserControl
	{

        #region "Control Methods"

        #region " Web Form Designer generated code "

        /// <summary>
        /// Hides the listed properties from the designer's property grid, so layout and text are
        /// set through the Custom-category properties instead.
        /// </summary>
        internal class CustomComboBoxDesigner : System.Windows.Forms.Design.ControlDesigner
        {

            /// <summary>
            /// Runs after the base designer has built the property table; each Remove drops one
            /// entry by name.
            /// </summary>
            protected override void PostFilterProperties(IDictionary properties)
            {
                properties.Remove("DataBindings");
                properties.Remove("DynamicProperties");
                properties.Remove("AccessibleDescription");
                properties.Remove("AccessibleName");
                properties.Remove("AccessibleRole");
                properties.Remove("AllowDrop");
                properties.Remove("AutoScroll");
                properties.Remove("AutoScrollMargin");
                properties.Remove("AutoScrollMinSize");
                properties.Remove("BackColor");
                properties.Remove("BackgroundImage");
                properties.Remove("Dock");
                properties.Remove("DockPadding");
                properties.Remove("ForeColor");
                properties.Remove("Font");
                properties.Remove("ImeMode");
                properties.Remove("RightToLeft");
                properties.Remove("Size");
                properties.Remove("Tag");
                properties.Remove("Text");
                properties.Remove("TextBoxText");
                properties.Remove("ListBoxText");
                properties.Remove("CloseListBox");
                properties.Remove("ListBoxCount");
            }
        }

		/// <summary>
		/// Holds the typed text, which feeds every filter, insert and delete on the list.
		/// </summary>
		private System.Windows.Forms.TextBox tbxInput;
		/// <summary>
		/// Toggles the list open and closed, then returns focus to the text box.
		/// </summary>
		private System.Windows.Forms.Button btnDropDownList;
		/// <summary>
		/// Bound to dv in the Load handler, and kept hidden except while the list is dropped down.
		/// </summary>
		private System.Windows.Forms.ListBox lbxInput;

        /// <summary>
        /// Only builds the child controls; no data is loaded until the Load event fires.
        /// </summary>
        public CustomComboBox()
		{
			//This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}
        #endregion

		#region " Component Designer generated code "
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(CustomComboBox));
			this.tbxInput = new System.Windows.Forms.TextBox();
			this.btnDropDownList = new System.Windows.Forms.Button();
			this.lbxInput = new System.Windows.Forms.ListBox();
			this.SuspendLayout();
			//
			//tbxInput
			//
			this.tbxInput.CausesValidation = false;
			this.tbxInput.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.tbxInput.Location = new System.Drawing.Point(0, 0);
			this.tbxInput.Name = "tbxInput";
			this.tbxInput.Size = new System.Drawing.Size(80, 21);
			this.tbxInput.TabIndex = 0;
			this.tbxInput.Text = "";
			this.tbxInput.TextChanged += new System.EventHandler(this.tbxInput_TextChanged);
			this.tbxInput.KeyDown += new System.Windows.Forms.KeyEventHandler(this.tbxInput_KeyDown);
			//
			//btnDropDownList
			//
			this.btnDropDownList.BackColor = System.Drawing.Color.Gainsboro;
			this.btnDropDownList.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnDropDownList.BackgroundImage")));
			this.btnDropDownList.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnDropDownList.Image = ((System.Drawing.Image)(resources.GetObject("btnDropDownList.Image")));
			this.btnDropDownList.Location = new System.Drawing.Point(80, 2);
			this.btnDropDownList.Name = "btnDropDownList";
			this.btnDropDownList.Size = new System.Drawing.Size(18, 18);
			this.btnDropDownList.TabIndex = 1;
			this.btnDropDownList.TabStop = false;
			this.btnDropDownList.Click += new System.EventHandler(this.btnDropDownList_Click);
			//
			//lbxInput
			//
			this.lbxInput.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lbxInput.ItemHeight = 15;
			this.lbxInput.Location = new System.Drawing.Point(0, 22);
			this.lbxInput.Name = "lbxInput";
			this.lbxInput.Size = new System.Drawing.Size(100, 109);
			this.lbxInput.TabIndex = 2;
			this.lbxInput.TabStop = false;
			this.lbxInput.MouseUp += new System.Windows.Forms.MouseEventHandler(this.lbxInput_MouseUp);
			//
			//CustomComboBox
			//
			this.Controls.Add(this.lbxInput);
			this.Controls.Add(this.tbxInput);
			this.Controls.Add(this.btnDropDownList);
			this.Name = "CustomComboBox";
			this.Size = new System.Drawing.Size(100, 20);
			this.Load += new System.EventHandler(this.CustomComboBox_Load);
			this.ResumeLayout(false);

		}
        #endregion

        #endregion

        #region "Control Initialization"

        //Identify database in which the ListValue table is located
        private string ccbdatasource;
        /// <summary>
        /// The database name, placed into the connection string's initial catalog in the Load
        /// handler; it is set to null when both connection attempts fail.
        /// </summary>
        [Category("Custom"), DefaultValue((string)null)]
        public string ListBoxDataSource
        {
            get
            {
                return ccbdatasource;
            }
            set
            {
                ccbdatasource = value;
            }
        }
        //Identify the ListValue table
        private string ccbdatatable;
        /// <summary>
        /// The table name used in the SELECT, INSERT and DELETE statements and as the DataSet table
        /// name; the table must have a ListValue column.
        /// </summary>
        [Category("Custom"), DefaultValue((string)null)]
        public string ListBoxTable
        {
            get
            {
                return ccbdatatable;
            }
            set
            {
                ccbdatatable = value;
            }
        }

		/// <summary>
		/// Created in the Load handler and then reopened and closed around each insertRow and
		/// deleteRow command.
		/// </summary>
		SqlConnection cnn;
		SqlDataAdapter da = new SqlDataAdapter();
		/// <summary>
		/// Holds the loaded rows in a table named after ListBoxTable; inserts and deletes are
		/// applied here as well as in the database.
		/// </summary>
		DataSet ds = new DataSet();
		DataTable dt = new DataTable();
        /// <summary>
        /// The list box's data source, sorted by ListValue; changing RowFilter changes which items
        /// the list box shows.
        /// </summary>
        DataView dv = new DataView();

        #endregion

        #region "Appearance Properties"

        /// <summary>
        /// The default must match the Arial 9 used in ResetControlFont and
        /// ShouldSerializeControlFont.
        /// </summary>
        private Font ccbfont = new Font("Arial", 9);
        [Category("Custom")]
        public Font ControlFont
        {
            get
            {                
              return ccbfont;
            }
            set
            {
                // Applies the font to both boxes, then resets dropdownwidth to the text box width
                // and remeasures every entry, so the list can shrink again after a smaller font.
                ccbfont = value;
                tbxInput.Font = ccbfont;
                lbxInput.Font = ccbfont;
                dropdownwidth = tbxInput.Width;
                updateListBoxWidth("All");
            }
        }

        /// <summary>
        /// Scratch value shared by the measurements in updateListBoxWidth.
        /// </summary>
        SizeF textSize;

        /// <summary>
        /// Only ever widens dropdownwidth to the widest string measured. The string "All" measures
        /// each row currently passing dv's filter; any other string measures just that text.
        /// Example: dropdownwidth 80 and a widest entry measuring 132.6 pixels gives 132, so the
        /// list becomes 152 pixels wide.
        /// </summary>
        private void updateListBoxWidth(string textString)
        {
            Graphics g = lbxInput.CreateGraphics();
            if (textString == "All")
            {
                for (int k = 0; k < dv.Count; k++)
                {
                    textSize = g.MeasureString(dv[k]["ListValue"].ToString(), ccbfont);
                    if ((int)textSize.Width > dropdownwidth)
                    {
                        dropdownwidth = (int)textSize.Width;
                    }
                }
            }
            else
            {
                textSize = g.MeasureString(textString, ccbfont);
                if ((int)textSize.Width > dropdownwidth)
                {
                    dropdownwidth = (int)textSize.Width;
                }
            }
            lbxInput.Width = dropdownwidth + 20;
            // The control itself widens only while the list is shown; the collapsed width is
            // restored by the closing paths.
            if (lbxInput.Visible) this.Width = dropdownwidth + 20;
            g.Dispose();
        }

        public void ResetControlFont() 
        {
            ControlFont = new Font("Arial", 9);
        }

        /// <summary>
        /// Font.Equals compares the font's properties, so a newly built Arial 9 counts as the
        /// default, and it is not written to designer code.
        /// </summary>
        public bool ShouldSerializeControlFont()
        {
            if (ControlFont.Equals(new Font("Arial", 9)))
            {
                return false;
            }
            else
            {
                return true;
            }
        }

        /// <summary>
        /// X is the text box width, and Y is the control's total height while the list is open,
        /// text box included.
        /// </summary>
        private Point ccbsize = new Point(80, 100);
        [Category("Custom")]
        public Point ControlSize
        {
            get
            {
                return ccbsize;
            }
            set
            {
                // Example: (80, 100) with a 21-pixel text box and an 18-pixel button gives a
                // 98-pixel-wide control and a 79-pixel list at top 21.
                ccbsize = value;
                this.Width = ccbsize.X + btnDropDownList.Width;
                this.Height = tbxInput.Height;
                tbxInput.Width = ccbsize.X;
                lbxInput.Width = ccbsize.X;
                btnDropDownList.Left = ccbsize.X;
                lbxInput.Height = ccbsize.Y - tbxInput.Height;
                tbxInput.Top = 0;
                lbxInput.Top = tbxInput.Height;
            }
        }

        public void ResetControlSize()
        {
            ControlSize = new Point(80, 100);
        }

        /// <summary>
        /// Compared against the same (80, 100) default that ResetControlSize restores.
        /// </summary>
        public bool ShouldSerializeControlSize()
        {
            if (ControlSize != new Point(80, 100))
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        //Define dropdownwidth
        private int dropdownwidth = 80;

        /// <summary>
        /// When true, the list opens above the text box. Each opening path moves the control up by
        /// ccbsize.Y minus the text box height, and each closing path moves it back. Every path
        /// checks lbxInput.Visible first so the shifts stay paired.
        /// </summary>
        private bool ccblistboxup = false;
        [Category("Custom"), DefaultValue(false)]
        public bool ListBoxUp
        {
            get
            {
                return ccblistboxup;
            }
            set
            {
                ccblistboxup = value;
            }
        }

        #endregion

        #region "Action Properties"

        /// <summary>
        /// The last committed text; the getter below refreshes it from the text box.
        /// </summary>
        private string ccbtext;
        [Category("Custom"), DefaultValue((string)null)]
        public string TextBoxText
        {
            get
            {
                ccbtext = tbxInput.Text;
                return ccbtext;
            }
            set
            {
                ccbtext = value;
                tbxInput.Text = ccbtext;
            }
        }

        /// <summary>
        /// Write-only trigger: assigning any value, true or false, closes the list and commits the
        /// typed text.
        /// </summary>
        [Category("Custom")]
        public bool CloseListBox
        {
            set
            {
                // Clearing the text box selection here leaves the caret at the start.
                tbxInput.SelectionLength = 0;
                tbxInput.SelectionStart = 0;
                if (lbxInput.Visible)
                {
                    ccbtext = tbxInput.Text;
                    lbxInput.Visible = false;
                    this.Width = ccbsize.X + btnDropDownList.Width;
                    this.Height = tbxInput.Height;
                    if (ccblistboxup)
                    {
                        this.Top += ccbsize.Y - tbxInput.Height;
                        tbxInput.Top = 0;
                        btnDropDownList.Top = 2;
                        lbxInput.Top = tbxInput.Height;
                    }
                }
                // Without a trailing % this is an exact-match filter; the filter stays set
                // afterwards, so a reopened list shows only the match until another filter
                // replaces it.
                dv.RowFilter = "ListValue like '" + escapeLikeValue(tbxInput.Text) + "'";
                // Empty text is never inserted; only non-empty text matching no row reaches
                // insertRow.
                if ((dv.Count < 1) & (tbxInput.Text.Length > 0))
                {
                    insertRow();
                }
            }
        }

        #endregion

        #region "Database Event Handlers"

        //quote a value for use inside a LIKE filter expression
        private static string escapeLikeValue(string value)
        {
            // Wraps [, ], * and % in brackets so they match literally in a DataView LIKE filter,
            // and doubles single quotes so the value stays inside the quoted literal. Example: 50%
            // o'clock becomes 50[%] o''clock; callers add their own trailing % for prefix matches.
            StringBuilder sb = new StringBuilder();
            foreach (char c in value)
            {
                if (c == '[' || c == ']' || c == '*' || c == '%')
                {
                    sb.Append('[').Append(c).Append(']');
                }
                else if (c == '\'')
                {
                    sb.Append("''");
                }
                else
                {
                    sb.Append(c);
                }
            }
            return sb.ToString();
        }

        /// <summary>
        /// Skipped in the designer, so no database is contacted at design time.
        /// </summary>
        private void CustomComboBox_Load(object sender, System.EventArgs e)
        {
            if (!this.DesignMode)
            {
                cnn = new SqlConnection();
                try
                {
                    // Tries Windows authentication first; the catch below retries with a SQL
                    // login.
                    cnn.ConnectionString = "data source=localhost;initial catalog=" + ccbdatasource + ";integrated security=SSPI;persist security info=False;packet size=4096";
                    cnn.Open();
                }
                catch
                {
                    try
                    {
                        cnn.ConnectionString = "data source=localhost;initial catalog=" + ccbdatasource + ";persist security info=False;user id=sa;packet size=4096";
                        cnn.Open();
                    }
                    catch (Exception ex)
                    {
                        // On a second failure the method returns with dv unbound, which insertRow
                        // checks for.
                        MessageBox.Show(ex.Message);
                        ccbdatasource = null;
                        return;
                    }
                }
                SqlCommand cmd = cnn.CreateCommand();
                cmd.CommandText = "SELECT ListValue FROM " + ccbdatatable;
                da = new SqlDataAdapter(cmd);
                // FillSchema loads column metadata such as MaxLength, which the plain Fill does
                // not supply.
                da.FillSchema(ds, SchemaType.Source);
                da.Fill(ds, ccbdatatable);
                // The connection is closed right after loading; insertRow and deleteRow reopen it
                // for each command.
                cnn.Close();
                dv.Table = ds.Tables[ccbdatatable];
                dv.Sort = "ListValue";
                // Takes the column length from the first table in ds, the one FillSchema added.
                // This limits what can be typed, and the same length sizes the parameters in
                // insertRow and deleteRow.
                tbxInput.MaxLength = ds.Tables[0].Columns[0].MaxLength;
                lbxInput.DataSource = dv;
                lbxInput.DisplayMember = "ListValue";
                // Binding selects the first item, so the selection is cleared to leave the typed
                // text in charge.
                lbxInput.SelectedIndex = -1;
                lbxInput.TabStop = false;
                lbxInput.Visible = false;
                // No filter is set yet, so this measures every loaded row.
                dropdownwidth = ccbsize.X;
                updateListBoxWidth("All");
            }
        }

        //Control Pseudo - Events

        //dropdown listbox
        private void btnDropDownList_Click(object sender, System.EventArgs e)
        {
            if (!lbxInput.Visible)
            {
                // Opening with the button clears the filter so the whole list shows.
                dv.RowFilter = null;
                if (ccblistboxup)
                {
                    // Example: with Y 100 and a 21-pixel text box, the control moves up 79 pixels.
                    // The text box and button move down 79, so they stay where they were on
                    // screen, and the list fills the top 79 pixels.
                    this.Top -= ccbsize.Y - tbxInput.Height;
                    tbxInput.Top += ccbsize.Y - tbxInput.Height;
                    btnDropDownList.Top += ccbsize.Y - tbxInput.Height;
                    lbxInput.Top = 0;
                }
                this.Height = ccbsize.Y;
                this.Width = dropdownwidth + 20;
                lbxInput.Visible = true;
            }
            else
            {
                lbxInput.Visible = false;
                this.Width = ccbsize.X + btnDropDownList.Width;
                this.Height = tbxInput.Height;
                if (ccblistboxup)
                {
                    this.Top += ccbsize.Y - tbxInput.Height;
                    tbxInput.Top = 0;
                    btnDropDownList.Top = 2;
                    lbxInput.Top = tbxInput.Height;
                }
            }
            // Returns focus so typing continues, and so the arrow and Delete keys reach
            // tbxInput_KeyDown.
            tbxInput.Focus();
        }

        //does textbox contents match listbox contents?
        private void tbxInput_TextChanged(object sender, System.EventArgs e)
        {
            // Each keystroke narrows the list to entries that start with the typed text.
            dv.RowFilter = "ListValue like '" + escapeLikeValue(tbxInput.Text) + "%'";
            // Clearing the selection makes Tab or Enter commit the typed text rather than a stale
            // highlighted item.
            lbxInput.SelectedIndex = -1;
            // The list opens only while the text box has focus, so text set from code or from a
            // list click does not pop it open.
            if (tbxInput.Focused & (dv.Count >= 1) & (tbxInput.Text.Length >= 1))
            {
                if (!lbxInput.Visible)
                {
                    if (ccblistboxup)
                    {
                        this.Top -= ccbsize.Y - tbxInput.Height;
                        tbxInput.Top += ccbsize.Y - tbxInput.Height;
                        btnDropDownList.Top += ccbsize.Y - tbxInput.Height;
                        lbxInput.Top = 0;
                    }
                    this.Height = ccbsize.Y;
                    this.Width = dropdownwidth + 20;
                    lbxInput.Visible = true;
                    lbxInput.SelectedIndex = -1;
                }
            }
            else
            {
                // Closes the list when nothing matches, the text is empty, or the text box lacks
                // focus.
                if (lbxInput.Visible)
                {
                    lbxInput.Visible = false;
                    this.Width = ccbsize.X + btnDropDownList.Width;
                    this.Height = tbxInput.Height;
                    if (ccblistboxup)
                    {
                        this.Top += ccbsize.Y - tbxInput.Height;
                        tbxInput.Top = 0;
                        btnDropDownList.Top = 2;
                        lbxInput.Top = tbxInput.Height;
                    }
                }
            }
        }

        //check for down arrow key press
        private void tbxInput_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            // Down opens the list when at least one entry starts with the text; with empty text
            // the filter is just %, so all entries show. Once the list is open, Down moves the
            // selection one item down and stops at the last item, starting from item 0 when
            // nothing is selected.
            if (e.KeyCode == Keys.Down)
            {
                e.Handled = true;
                if (!lbxInput.Visible)
                {
                    dv.RowFilter = "ListValue like '" + escapeLikeValue(tbxInput.Text) + "%'";
                    if (dv.Count > 0)
                    {
                        if (ccblistboxup)
                        {
                            this.Top -= ccbsize.Y - tbxInput.Height;
                            tbxInput.Top += ccbsize.Y - tbxInput.Height;
                            btnDropDownList.Top += ccbsize.Y - tbxInput.Height;
                            lbxInput.Top = 0;
                        }
                        this.Height = ccbsize.Y;
                        this.Width = dropdownwidth + 20;
                        lbxInput.Visible = true;
                    }
                }
                else
                {
                    if (lbxInput.SelectedIndex + 1 < lbxInput.Items.Count)
                    {
                        lbxInput.SelectedIndex = lbxInput.SelectedIndex + 1;
                    }
                }
            }

            // Up stops at the first item; it neither clears the selection nor closes the list.
            if (e.KeyCode == Keys.Up)
            {
                e.Handled = true;
                if (lbxInput.Visible)
                {
                    if (lbxInput.SelectedIndex > 0)
                    {
                        lbxInput.SelectedIndex = lbxInput.SelectedIndex - 1;
                    }
                }
            }

            // Delete works only on a selected item in an open list. ProcessDialogKey leaves the
            // selection alone for Delete so that it is still set here.
            if (e.KeyCode == Keys.Delete)
            {
                if (lbxInput.SelectedIndex == -1)
                {
                    MessageBox.Show("Please use the down arrow to select an item from the list to delete.", "Delete Selection", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                }
                else
                {
                    if (lbxInput.Visible)
                    {
                        if (MessageBox.Show("Delete " + lbxInput.Text + "?", "Delete Selection", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) == DialogResult.Yes)
                        {
                            deleteRow();
                            this.Height = tbxInput.Height;
                            lbxInput.Visible = false;
                            this.Width = ccbsize.X + btnDropDownList.Width;
                            if (ccblistboxup)
                            {
                                this.Top += ccbsize.Y - tbxInput.Height;
                                tbxInput.Top = 0;
                                btnDropDownList.Top = 2;
                                lbxInput.Top = tbxInput.Height;
                            }
                        }
                    }
                }
            }
        }

        //allow user to delete item from control's list
        private void deleteRow()
        {
            // Deletes the database row first, then the matching DataSet row. The finally block
            // closes the connection even when the command throws, and that exception then skips
            // the in-memory delete.
            SqlCommand cmd = cnn.CreateCommand();

            //delete record from ListValue table
            cmd.CommandText = "DELETE FROM " + ccbdatatable + " WHERE ListValue = @ListValue";
            // Sized to the column length that the Load handler read into tbxInput.MaxLength.
            cmd.Parameters.Add(new SqlParameter("@ListValue", SqlDbType.VarChar, tbxInput.MaxLength));
            cmd.Parameters["@ListValue"].Value = lbxInput.Text;
            cmd.CommandType = CommandType.Text;
            cnn.Open();
            try { cmd.ExecuteNonQuery(); }
            finally { cnn.Close(); }

            //apply delete to dataset
            DataRow dr;
            // Quotes are doubled so text containing an apostrophe still forms a valid Select
            // expression.
            DataRow[] foundRow = ds.Tables[ccbdatatable].Select("ListValue='" + lbxInput.Text.Replace("'", "''") + "'");
            dr = foundRow[0];
            dr.Delete();
            // AcceptChanges removes the deleted row from the table so dv drops it; it writes
            // nothing to the database.
            ds.AcceptChanges();
        }

        //check for right click to allow user to delete item from control's list
        private void lbxInput_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            // Right-click deletes; any other button picks the item into the text box.
            if (e.Button == MouseButtons.Right)
            {
                //a click below the last item selects nothing
                if (lbxInput.TopIndex + (e.Y / lbxInput.ItemHeight) >= lbxInput.Items.Count) return;
                // Example: TopIndex 4, e.Y 37 and ItemHeight 15 give 4 + 37 / 15 = 4 + 2 = item 6.
                lbxInput.SelectedIndex = lbxInput.TopIndex + (e.Y / lbxInput.ItemHeight);
                if (MessageBox.Show("Delete " + lbxInput.Text + "?", "Delete Selection", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) == DialogResult.Yes)
                {
                    deleteRow();
                    this.Height = tbxInput.Height;
                    lbxInput.Visible = false;
                    this.Width = ccbsize.X + btnDropDownList.Width;
                    if (ccblistboxup)
                    {
                        this.Top += ccbsize.Y - tbxInput.Height;
                        tbxInput.Top = 0;
                        btnDropDownList.Top = 2;
                        lbxInput.Top = tbxInput.Height;
                    }
                }
            }
            else
            {
                // An exact match closes the list here directly. Otherwise, the assignment below
                // changes the text, and tbxInput_TextChanged re-filters and closes the list when
                // the text box lacks focus.
                if (tbxInput.Text == lbxInput.Text)
                {
                    this.Height = tbxInput.Height;
                    lbxInput.Visible = false;
                    this.Width = ccbsize.X + btnDropDownList.Width;
                    if (ccblistboxup)
                    {
                        this.Top += ccbsize.Y - tbxInput.Height;
                        tbxInput.Top = 0;
                        btnDropDownList.Top = 2;
                        lbxInput.Top = tbxInput.Height;
                    }
                }
                tbxInput.Text = lbxInput.Text;
            }
        }

        //add item to control's list
        private void insertRow()
        {
            //no list was loaded: there is no table to add to
            if (dv.Table == null) return;
            // Inserts into the database first, then adds the same value to the DataSet, so the
            // list shows it without a reload.
            SqlCommand cmd = cnn.CreateCommand();

            //add record to ListValue table
            cmd.CommandText = "INSERT INTO " + ccbdatatable + " (ListValue) VALUES (@ListValue)";
            cmd.Parameters.Add(new SqlParameter("@ListValue", SqlDbType.VarChar, tbxInput.MaxLength));
            cmd.Parameters["@ListValue"].Value = tbxInput.Text;
            cmd.CommandType = CommandType.Text;
            cnn.Open();
            try { cmd.ExecuteNonQuery(); }
            finally { cnn.Close(); }

            //apply insert to dataset
            DataRow dr = ds.Tables[ccbdatatable].NewRow();
            // Column 0 is ListValue, since the load query selects only that column.
            dr[0] = tbxInput.Text;
            ds.Tables[ccbdatatable].Rows.Add(dr);
            // Marks the new row as unchanged; the database write already happened above.
            ds.AcceptChanges();
        }

        //implement other key events
        protected override bool ProcessDialogKey(Keys keyData)
        {
            //check for tab or Enter key press
            if (keyData == Keys.Tab | keyData == Keys.Return)
            {
                // Tab and Enter commit: the highlighted item wins over the typed text when one is
                // selected.
                if (lbxInput.Visible)
                {
                    if (lbxInput.SelectedIndex == -1)
                    {
                        ccbtext = tbxInput.Text;
                    }
                    else
                    {
                        tbxInput.Text = lbxInput.Text;
                        ccbtext = lbxInput.Text;
                    }
                    lbxInput.Visible = false;
                    this.Width = ccbsize.X + btnDropDownList.Width;
                    this.Height = tbxInput.Height;
                    if (ccblistboxup)
                    {
                        this.Top += ccbsize.Y - tbxInput.Height;
                        tbxInput.Top = 0;
                        btnDropDownList.Top = 2;
                        lbxInput.Top = tbxInput.Height;
                    }
                }
                // Same exact-match check and insert as CloseListBox.
                dv.RowFilter = "ListValue like '" + escapeLikeValue(tbxInput.Text) + "'";
                if ((dv.Count < 1) & (tbxInput.Text.Length > 0))
                {
                    insertRow();
                }
                // The base call still lets Tab move focus; returning true marks the key as
                // handled.
                base.ProcessDialogKey(keyData);
                // Widens the list if the committed text is longer than any entry so far.
                updateListBoxWidth(tbxInput.Text);
                return true;
            }
            // Any other key clears the list selection, except Delete, whose handler needs it.
            if (keyData != Keys.Delete)
                lbxInput.SelectedIndex = -1;
            base.ProcessDialogKey(keyData);
            // Returns false whatever the base call returned.
            return false;
        }

        #endregion

    }
}
