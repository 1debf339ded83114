/*
 * Wraps a DataGridView, a caption Label placed above it, and a datagridFormat that remembers each
 * cell's format string. The get_/set_ pairs act as indexed properties over cells, rows and
 * columns, and most setters swallow exceptions so that a bad index or cell type leaves the grid
 * unchanged. Cell types are switched by replacing grid cells with new checkbox, combo, button or
 * image cells. Two sorted lists keyed by column index track the widest text placed in each column
 * and its measured pixel width. The combo setters feed these lists, and Initialize clears them.
 * Text measurement draws on the caption label's graphics, so a caption must exist before any width
 * is measured.
 */
using System.Collections.Generic;

using System;
using System.Collections;

using System.Windows.Forms;

using System.Data;

using System.Drawing;

namespace DalnoMex
{
	public class datagridDisplay
	{
		//Defines the datagrid, the label of the caption & the format
		private DataGridView m_objDataGridView;
		/// <summary>
		/// The caption shown above the grid; ConfigureTheGridCaption sizes and positions it.
		/// </summary>
		private System.Windows.Forms.Label m_lableObjGridHeader;
		/// <summary>
		/// Holds the format strings that set_CellFormat stores and get_CellFormat returns.
		/// </summary>
		private datagridFormat m_objDataFridFormat;
		/// <summary>
		/// Width of the most recently measured combo value, in pixels.
		/// </summary>
		private int m_intCellValueWidthInPixel;
		//Defines names of the specific column that need to be presented "Nicely'
		protected SortedList<int, string> m_strArraySpecialColumnsText = new SortedList<int, string>();
		/// <summary>
		/// Widest measured value per column, in pixels. The first value measured for a column seeds
		/// its entry.
		/// </summary>
		private readonly SortedList<int, int> m_intMaxCellWidthInPixel = new SortedList<int, int>();
		/// <summary>
		/// Size from the most recent MeasureString call, shared by both GetStringLengthInPixel
		/// overloads.
		/// </summary>
		private SizeF m_objSize = new SizeF();

		public datagridDisplay()
		{
		}
		
		/// <summary>
		/// Stores the three references only; nothing on the grid or label is changed here.
		/// </summary>
		public datagridDisplay(ref DataGridView datagrid, ref System.Windows.Forms.Label caption, ref datagridFormat gridformat)
		{
			//Save the grid
			m_objDataGridView = datagrid;
			//Saves the formatting
			m_objDataFridFormat = gridformat;
			m_lableObjGridHeader = caption;
		}

		//Initilalize the grid caption font and the column width tracking
		public void Initialize(string CaptionFontName, int CaptionFontSize, System.Drawing.FontStyle CaptionFontStyle)
		{
			// Without a caption, a new label is created with the requested font. An existing label
			// gets a new font only when the name, size or style differs. Both width-tracking lists
			// are emptied either way.
			if (m_lableObjGridHeader == null) {
				TheCaption = new System.Windows.Forms.Label();
				TheCaption.Font = new System.Drawing.Font(CaptionFontName, CaptionFontSize, CaptionFontStyle);
			} else if (m_lableObjGridHeader.Font.Name != CaptionFontName || m_lableObjGridHeader.Font.Size != CaptionFontSize || m_lableObjGridHeader.Font.Style != CaptionFontStyle) {
				m_lableObjGridHeader.Font = new System.Drawing.Font(CaptionFontName, CaptionFontSize, CaptionFontStyle);
			}
			this.m_strArraySpecialColumnsText.Clear();
			this.m_intMaxCellWidthInPixel.Clear();
			m_intCellValueWidthInPixel = 0;
		}
		
		public void Initialize(ref DataGridView datagrid)
		{
			m_objDataGridView = new DataGridView();
			m_objDataGridView = datagrid;
		}

		/// <summary>
		/// Requires a caption label; with none, reading or writing throws.
		/// </summary>
		public string CaptionText {
			get { return m_lableObjGridHeader.Text; }
			set { m_lableObjGridHeader.Text = value; }
		}
		public int get_ColumnWidth(int colnum)
		{
			return m_objDataGridView.Columns[colnum].Width;
		}
		/// <summary>
		/// An invalid column index or width is ignored silently.
		/// </summary>
		public void set_ColumnWidth(int colnum, int value)
		{
			try {
				m_objDataGridView.Columns[colnum].Width = value;
			} catch (Exception) {
		
			}
		}

		public DataGridViewContentAlignment get_ColumnAlignment(int colnum)
		{
			return m_objDataGridView.Columns[colnum].DefaultCellStyle.Alignment;
		}

		public void set_ColumnAlignment(int colnum, DataGridViewContentAlignment value)
		{
			try {
				m_objDataGridView.Columns[colnum].DefaultCellStyle.Alignment = value;
			} catch (Exception) {
		
			}
		}

		public DataGridView TheDataGrid {
			get { return m_objDataGridView; }
			set {
				m_objDataGridView = new DataGridView();
				m_objDataGridView = value;
			}
		}

		public Label TheCaption {
			get { return m_lableObjGridHeader; }
			set {
				m_lableObjGridHeader = new Label();
				m_lableObjGridHeader = value;
			}
		}

		public datagridFormat TheDatagridFormat {
			get { return m_objDataFridFormat; }
			set {
				m_objDataFridFormat = new datagridFormat();
				m_objDataFridFormat = value;
			}
		}

		public string get_CellFormat(int rownum, int colnum)
		{
			return m_objDataFridFormat.get_CellFormat(rownum, colnum);
		}

		/// <summary>
		/// Checkbox cells are left alone and their format is not saved. An empty format is stored
		/// as "{0:0}". A numeric value is converted to float and replaced by its formatted text:
		/// 3.7 with "{0:0}" becomes "4", and with "{0:0.00}" it becomes "3.70".
		/// </summary>
		public void set_CellFormat(int rownum, int colnum, string value)
		{
			float aval = 0;
			string LastVal = null;
			try {
				if (m_objDataGridView.Rows[rownum].Cells[colnum].GetType().ToString() == "System.Windows.Forms.DataGridViewCheckBoxCell") {
					return;
				}
				//But need to save the format anyway, in case it is a correct format for this value.
				if (string.IsNullOrEmpty(value)) {
					m_objDataFridFormat.set_CellFormat(rownum, colnum, "{0:0}");
					value = "{0:0}";
				} else {
					m_objDataFridFormat.set_CellFormat(rownum, colnum, value);
				}
				if (Simulate.IsNumeric(m_objDataGridView.Rows[rownum].Cells[colnum].Value)) {

					aval = Convert.ToSingle(m_objDataGridView.Rows[rownum].Cells[colnum].Value);
					LastVal = string.Format(value.ToString(), aval);
					m_objDataGridView.Rows[rownum].Cells[colnum].Value = LastVal;
				}
			} catch (Exception) {
			}
		}

		/// <summary>
		/// Row 0's format stands for the whole column.
		/// </summary>
		public string get_ColumnFormat(int colnum)
		{
			return get_CellFormat(0, colnum);
		}

		/// <summary>
		/// Applies the format to every grid row in turn.
		/// </summary>
		public void set_ColumnFormat(int colnum, string value)
		{
			int i = 0;
			try {
				for (i = 0; i <= m_objDataGridView.Rows.Count - 1; i++) {
					set_CellFormat(i, colnum, value);
				}
			} catch (Exception) {
			}
		}

		public System.Drawing.Color get_RowColor(int rownum)
		{
			// Column 0's back color stands for the whole row.
			return m_objDataGridView.Rows[rownum].Cells[0].Style.BackColor;
		}
		public void set_RowColor(int rownum, System.Drawing.Color value)
		{
			int j = 0;
			// Each cell has its own try, so one failing cell does not stop the rest of the row.
			for (j = 0; j <= m_objDataGridView.Columns.Count - 1; j++) {
				try {
					m_objDataGridView.Rows[rownum].Cells[j].Style.BackColor = value;
				} catch (Exception) {
				}
			}
		}

		public void set_ColumnSpecialPresentation(int colnum, string LongestTextShowOnField, Column_Special_Presentation value)
		{
			// DateColumn stores today's date in dd-MMM-yyyy form as sample text, and TextColumn
			// stores the given text. SortedList.Add throws on a duplicate key, and that exception
			// is caught, so the first registration for a column stays. Any other value leaves the
			// list unchanged.
			switch (value) {
				case Column_Special_Presentation.DateColumn:
					try {
						m_strArraySpecialColumnsText.Add(colnum, string.Format("{0:dd-MMM-yyyy}", DateTime.Now.Date));
					} catch (Exception) {
					}
					break;
				case Column_Special_Presentation.TextColumn:
					try {
						m_strArraySpecialColumnsText.Add(colnum, LongestTextShowOnField);
					} catch (Exception) {
					}
					break;
			}
		}
		

		public DataGridViewCell get_ColumnPresentation(int colnum)
		{
			// Row 0's cell serves as the column's sample.
			return m_objDataGridView.Rows[0].Cells[colnum];
		}
		public void set_ColumnPresentation(int colnum, DataGridViewCell value)
		{
			int i = 0;
			DataTable dt = null;
			DataGridViewCheckBoxCell[] cb = null;
			DataGridViewComboBoxCell[] cc = null;
			DataGridViewButtonCell[] bt = null;
			DataGridViewImageCell[] ic = null;
			try {
				// The replacement type comes from the runtime type name of value; value itself is
				// never placed in the grid. Each case needs the DataSource to be a DataTable.
				switch (value.GetType().ToString()) {
					case "System.Windows.Forms.DataGridViewCheckBoxCell":
						if (m_objDataGridView.DataSource != null) {
							dt = new DataTable();
							dt = (DataTable)m_objDataGridView.DataSource;
							for (i = 0; i <= dt.Rows.Count - 1;
								i++) {
								// Normalizes the table column to booleans before the cells change.
								// A numeric value is true when nonzero ("2" gives true, "0"
								// false); other text is true only when it equals "True".
								if (Simulate.IsNumeric(dt.Rows[i][colnum])) {
									if (Convert.ToSingle(dt.Rows[i][colnum]) != 0)
										dt.Rows[i][colnum] = true;
									else
										dt.Rows[i][colnum] = false;
								} else {
									if (Convert.ToString(dt.Rows[i][colnum]) == "True")
										dt.Rows[i][colnum] = true;
									else
										dt.Rows[i][colnum] = false;
								}
							}
							cb = new DataGridViewCheckBoxCell[m_objDataGridView.Rows.Count];
							for (i = 0; i <= m_objDataGridView.Rows.Count - 1; i++) {
								cb[i] = new DataGridViewCheckBoxCell();
								m_objDataGridView.Rows[i].Cells[colnum] = cb[i];
							}
						}
						break;
					case "System.Windows.Forms.DataGridViewComboBoxCell":
						if (m_objDataGridView.DataSource != null) {
							dt = new DataTable();
							dt = (DataTable)m_objDataGridView.DataSource;
							try {
								// Registers the column with empty sample text so later combo
								// setters can record the widest item. An existing entry is kept.
								m_strArraySpecialColumnsText.Add(colnum, "");
							} catch (Exception) {
							}
							cc = new DataGridViewComboBoxCell[m_objDataGridView.Rows.Count];
							// Each combo cell starts with one item: that row's current table value
							// as text.
							for (i = 0; i <= dt.Rows.Count - 1; i++) {
								cc[i] = new DataGridViewComboBoxCell();
								cc[i].Items.Add(dt.Rows[i][colnum].ToString());
								m_objDataGridView.Rows[i].Cells[colnum] = cc[i];
							}
						}
						break;
					case "System.Windows.Forms.DataGridViewButtonCell":
						if (m_objDataGridView.DataSource != null) {
							dt = new DataTable();
							dt = (DataTable)m_objDataGridView.DataSource;
							bt = new DataGridViewButtonCell[m_objDataGridView.Rows.Count];
							for (i = 0; i <= m_objDataGridView.Rows.Count - 1; i++) {
								bt[i] = new DataGridViewButtonCell();
								m_objDataGridView.Rows[i].Cells[colnum] = bt[i];
							}
						}
						break;
					case "System.Windows.Forms.DataGridViewImageCell":
						if (m_objDataGridView.DataSource != null) {
							dt = new DataTable();
							dt = (DataTable)m_objDataGridView.DataSource;
							ic = new DataGridViewImageCell[m_objDataGridView.Rows.Count];
							for (i = 0; i <= m_objDataGridView.Rows.Count - 1;
								i++) {
								ic[i] = new DataGridViewImageCell();
								// The image cells expect Icon values rather than Image values.
								ic[i].ValueIsIcon = true;
								m_objDataGridView.Rows[i].Cells[colnum] = ic[i];
							}
						}
						break;
				}
			} catch (Exception) {
			}
		}

		public object get_CellPresentation(int rownum, int colnum)
		{
			return m_objDataGridView.Rows[rownum].Cells[colnum];
		}
		public void set_CellPresentation(int rownum, int colnum, object value)
		{
			DataTable dt = null;
			DataGridViewComboBoxCell cb = null;
			DateTimePickerCell adtc = null;
			DataGridViewCheckBoxCell cc = null;
			DateTimePicker dk = new DateTimePicker();
			try {
				switch (value.GetType().ToString()) {
					case "PlatiNetBreeder.DateTimePickerCell":
						dt = (DataTable)m_objDataGridView.DataSource;
						adtc = new DateTimePickerCell();
						adtc.initialize(this.m_objDataGridView, dt);
						adtc.CreatePicker(rownum - 1, colnum);
						adtc.TheDateTimePicker.Format = DateTimePickerFormat.Short;
						adtc.TheDateTimePicker.Value = Convert.ToDateTime(dt.Rows[rownum][colnum]);
						break;
					// The per-cell combo case works like the column version: the column is
					// registered for width tracking, and the new cell starts with its row's value
					// as the only item.
					case "System.Windows.Forms.DataGridViewComboBoxCell":
						if (m_objDataGridView.DataSource != null) {
							dt = new DataTable();
							dt = (DataTable)m_objDataGridView.DataSource;
							try {
								//Always empty the text, to wait for a new item with greater text
								m_strArraySpecialColumnsText.Add(colnum, "");
							} catch (Exception) {
							}
							cb = new DataGridViewComboBoxCell();
							cb.Items.Add(dt.Rows[rownum][colnum].ToString());
							m_objDataGridView.Rows[rownum].Cells[colnum] = cb;
						}
						break;
					case "System.Windows.Forms.DataGridViewCheckBoxCell":
						if (m_objDataGridView.DataSource != null) {
							dt = new DataTable();
							dt = (DataTable)m_objDataGridView.DataSource;
							// Unlike the column version, the value goes straight through
							// Convert.ToSingle; text such as "True" throws here and the catch
							// leaves the cell unchanged.
							if (Convert.ToSingle(dt.Rows[rownum][colnum]) != 0)
								dt.Rows[rownum][colnum] = true;
							else
								dt.Rows[rownum][colnum] = false;
							cc = new DataGridViewCheckBoxCell();
							m_objDataGridView.Rows[rownum].Cells[colnum] = cc;
						}
						break;
				}
			} catch (Exception) {
			}
		}


		/// <summary>
		/// Column 0's format stands for the whole row.
		/// </summary>
		public string get_RowFormat(int rownum)
		{
			return get_CellFormat(rownum, 0);
		}
		public void set_RowFormat(int rownum, string value)
		{
			int j = 0;
			for (j = 0; j <= m_objDataGridView.Columns.Count - 1; j++) {
				try {
					set_CellFormat(rownum, j, value);
				} catch (Exception) {
				}
			}
		}

		/// <summary>
		/// Returns the cell's current value, not its item list.
		/// </summary>
		public object get_ComboCellList(int rownum, int colnum)
		{
			return m_objDataGridView.Rows[rownum].Cells[colnum].Value;
		}
		public void set_ComboCellList(int rownum, int colnum, object value)
		{
			DataGridViewComboBoxCell cb = null;
			DataTable dt = new DataTable();
			try {
				dt = (DataTable)m_objDataGridView.DataSource;
				cb = new DataGridViewComboBoxCell();
				// The cell must already be a combo cell; any other type fails the cast, and the
				// catch skips the rest.
				cb = (DataGridViewComboBoxCell)m_objDataGridView.Rows[rownum].Cells[colnum];
				m_intCellValueWidthInPixel = GetStringLengthInPixel(value.ToString(), m_objDataGridView.Font);
				if (!m_intMaxCellWidthInPixel.Keys.Contains(colnum)) {
					m_intMaxCellWidthInPixel.Add(colnum, m_intCellValueWidthInPixel);
				}
				// Reading the sample text requires the column to have been registered, for example
				// by set_ColumnPresentation. Because the first value seeds the maximum with its
				// own width, only an empty sample or a strictly wider value replaces the text. For
				// example, "Apple" (35 px) fills the empty sample, "Banana" (45 px) replaces it,
				// and "Fig" (20 px) leaves it.
				if (this.m_intMaxCellWidthInPixel[colnum] < m_intCellValueWidthInPixel || string.IsNullOrEmpty(m_strArraySpecialColumnsText[colnum])) {
					this.m_strArraySpecialColumnsText[colnum] = value.ToString();
					if (this.m_intMaxCellWidthInPixel[colnum] < m_intCellValueWidthInPixel) {
						this.m_intMaxCellWidthInPixel[colnum] = m_intCellValueWidthInPixel;
					}
				}
				// With no table value the item is simply appended. If value equals the table's
				// current value, the first item is dropped and value appended, provided the list
				// is not empty. object.Equals needs matching types, so the int 5 does not equal
				// the string "5".
				if (Convert.IsDBNull(dt.Rows[rownum][colnum])) {
					cb.Items.Add(value);
				} else {
					//If the value was changed - we want to remove the previous object from the combobox
					//in order to maintain the current options only
					if (object.Equals(value, dt.Rows[rownum][colnum])) {
						if (cb.Items.Count > 0) {
							cb.Items.RemoveAt(0);
							cb.Items.Add(value);
						}
					} else {
						cb.Items.Add(value);
					}
				}
			} catch (Exception) {
			}
		}

		public object get_ComboCellListNoRunOver(int rownum, int colnum)
		{
			return m_objDataGridView.Rows[rownum].Cells[colnum].Value;
		}
		public void set_ComboCellListNoRunOver(int rownum, int colnum, object value)
		{
			DataGridViewComboBoxCell cb = null;
			DataTable dt = new DataTable();
			try {
				dt = (DataTable)m_objDataGridView.DataSource;
				cb = new DataGridViewComboBoxCell();
				cb = (DataGridViewComboBoxCell)m_objDataGridView.Rows[rownum].Cells[colnum];
				// The item is always appended first, so a failure while measuring still leaves it
				// in the list.
				cb.Items.Add(value);
				//Here is the lest greater cell
				try {
					m_intCellValueWidthInPixel = GetStringLengthInPixel(value.ToString(), m_objDataGridView.Font);
					if (!m_intMaxCellWidthInPixel.Keys.Contains(colnum)) {
						m_intMaxCellWidthInPixel.Add(colnum, m_intCellValueWidthInPixel);
					}
					if (m_intMaxCellWidthInPixel[colnum] < m_intCellValueWidthInPixel) {
						// The SortedList indexer setter adds a missing key, so this overload needs
						// no prior registration; a column's first value never updates the text,
						// because it only seeds the maximum.
						m_strArraySpecialColumnsText[colnum] = value.ToString();
						m_intMaxCellWidthInPixel[colnum] = m_intCellValueWidthInPixel;
					}
				} catch (Exception) {
				}
			} catch (Exception) {
			}
		}

		public object get_Item(int rownum, int colnum)
		{
			try {
				// For a combo cell the result is the position of the current value's text among
				// the items, -1 when absent; other cells return their raw value. Any exception,
				// such as a null value on a combo cell, gives DBNull.
				if (m_objDataGridView.Rows[rownum].Cells[colnum].GetType().ToString() == "System.Windows.Forms.DataGridViewComboBoxCell") {
					DataGridViewComboBoxCell dc = new DataGridViewComboBoxCell();
					string s = null;
					dc = (DataGridViewComboBoxCell)m_objDataGridView.Rows[rownum].Cells[colnum];
					s = m_objDataGridView.Rows[rownum].Cells[colnum].Value.ToString();
					return dc.Items.IndexOf(s);
				}else 
					return m_objDataGridView.Rows[rownum].Cells[colnum].Value;
			} catch (Exception) {
				return DBNull.Value;
			}
		}
		public void set_Item(int rownum, int colnum, object value)
		{
			try {
				m_objDataGridView.Rows[rownum].Cells[colnum].Value = value;
			} catch (Exception) {
			}
		}
		/// <summary>
		/// Exposes the live list, so a caller's changes affect later width tracking.
		/// </summary>
		public SortedList<int, string> SpecialColumnsText { get { return this.m_strArraySpecialColumnsText; } }
		public object get_ComboCellListClear(int rownum, int colnum)
		{
			return m_objDataGridView.Rows[rownum].Cells[colnum].Value;
		}
		public void set_ComboCellListClear(int rownum, int colnum, object value)
		{
			DataGridViewComboBoxCell cb = null;
			try {
				cb = new DataGridViewComboBoxCell();
				cb = (DataGridViewComboBoxCell)m_objDataGridView.Rows[rownum].Cells[colnum];
				// value is not used; the item count is read first and index 0 is removed that many
				// times, emptying the list.
				if (cb.Items.Count > 0) {
					int n = cb.Items.Count;
					for (short i = 0; i < n; i++) {
						cb.Items.RemoveAt(0);
					}
				}
			} catch (Exception) {
			}
		}

		public void ConfigureTheGridCaption(int cap_height, string CaptionText, int CaptionBackColor, int CaptionForeColor)
		{
			int x = 0;
			int y = 0;
			int w = 0;
			int h = 0;
			try {
				this.CaptionText = CaptionText;
				// Color.FromArgb(int) reads a packed 32-bit ARGB value with alpha in the top byte;
				// for example, -65536 is opaque red.
				TheCaption.BackColor = System.Drawing.Color.FromArgb(CaptionBackColor);
				TheCaption.ForeColor = System.Drawing.Color.FromArgb(CaptionForeColor);
				h = cap_height;
				m_lableObjGridHeader.AutoSize = false;
				x = m_objDataGridView.Location.X;
				y = m_objDataGridView.Location.Y;
				w = m_objDataGridView.Width;
				m_lableObjGridHeader.Height = h;
				m_lableObjGridHeader.Width = w;
				// The label matches the grid's width and sits with its bottom edge on the grid's
				// top edge.
				m_lableObjGridHeader.Location = new Point(x, y - h);
				// Turning AutoSize on lets the label grow to its text's natural width. Text wider
				// than the grid doubles the height so it can wrap onto two lines. For example,
				// with the grid at (10,100), width 300 and cap_height 20, the label lands at
				// (10,80) with size 300x20, or at (10,60) with size 300x40 when the text is too
				// long.
				m_lableObjGridHeader.AutoSize = true;
				if ((m_lableObjGridHeader.Width > w)) {
					m_lableObjGridHeader.AutoSize = false;
					m_lableObjGridHeader.Height = cap_height * 2;
					m_lableObjGridHeader.Width = w;
					m_lableObjGridHeader.Location = new Point(x, y - m_lableObjGridHeader.Height);
				} else {
					m_lableObjGridHeader.AutoSize = false;
					m_lableObjGridHeader.Height = cap_height;
					m_lableObjGridHeader.Width = w;
					m_lableObjGridHeader.Location = new Point(x, y - m_lableObjGridHeader.Height);
				}

				m_lableObjGridHeader.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
				m_lableObjGridHeader.Visible = true;
			} catch (Exception) {
			}
		}

		public int GetStringLengthInPixel(string TheString, Font TheStringFont)
		{
			// Uses the caption's graphics, so a caption label must exist; the fractional width is
			// truncated toward zero.
			using (Graphics graph = m_lableObjGridHeader.CreateGraphics()) {
				m_objSize = graph.MeasureString(TheString, TheStringFont);
			}
			return (int)m_objSize.Width;
		}

		public int GetStringLengthInPixel(string TheString)
		{
			using (Graphics graph = m_lableObjGridHeader.CreateGraphics()) {
				// Measures in the grid's font instead of a caller-supplied one.
				m_objSize = graph.MeasureString(TheString, m_objDataGridView.Font);
			}
			return (int)m_objSize.Width;
		}

		public int ActualGridWidth()
		{
			return m_objDataGridView.Width;
		}

		public void ConfigureTheGridCaption(int cap_height)
		{
			int x = 0;
			int y = 0;
			int w = 0;
			int h = 0;
			try {
				// Repeats the layout of the longer overload but leaves text, colors and visibility
				// as they are.
				h = cap_height;
				m_lableObjGridHeader.AutoSize = false;
				x = m_objDataGridView.Location.X;
				y = m_objDataGridView.Location.Y;
				w = m_objDataGridView.Width;
				m_lableObjGridHeader.Height = h;
				m_lableObjGridHeader.Width = w;
				m_lableObjGridHeader.Location = new Point(x, y - h);
				m_lableObjGridHeader.AutoSize = true;
				if ((m_lableObjGridHeader.Width > w)) {
					m_lableObjGridHeader.AutoSize = false;
					m_lableObjGridHeader.Height = cap_height * 2;
					m_lableObjGridHeader.Width = w;
					m_lableObjGridHeader.Location = new Point(x, y - m_lableObjGridHeader.Height);
				} else {
					m_lableObjGridHeader.AutoSize = false;
					m_lableObjGridHeader.Height = cap_height;
					m_lableObjGridHeader.Width = w;
					m_lableObjGridHeader.Location = new Point(x, y - m_lableObjGridHeader.Height);
				}
				m_lableObjGridHeader.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			} catch (Exception) {
			}
		}

		//This creates a horizontal string within a row - like headers
		public void SetRowAsHeader(int row, int column)
		{
			// The whole row becomes purple and read-only, but only the given cell is centered,
			// white and bold.
			try {
				set_RowColor(row, Color.MediumPurple);
				TheDataGrid.Rows[row].ReadOnly = true;
				TheDataGrid.Rows[row].Cells[column].Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
				TheDataGrid.Rows[row].Cells[column].Style.ForeColor = Color.White;
				TheDataGrid.Rows[row].Cells[column].Style.Font = new Font(TheDataGrid.Font, FontStyle.Bold);
			} catch (Exception) {
			}
		}

		public int CalcGridHeight(int num_of_rows, System.Windows.Forms.ScrollBars scroll_type)
		{
			int tot_row_height = 0;
			int i = 0;
			try {
				// Adds the first num_of_rows row heights, the header height, and 16 when a
				// horizontal bar shows. For example, 3 rows of 22 plus a 23-pixel header give 89,
				// or 105 with Both. If a row index is out of range, the catch returns only the
				// heights summed so far.
				for (i = 0; i <= num_of_rows - 1; i++) {
					tot_row_height += m_objDataGridView.Rows[i].Height;
				}
				tot_row_height += m_objDataGridView.ColumnHeadersHeight;
				switch (scroll_type) {
					case System.Windows.Forms.ScrollBars.Both:
						return tot_row_height + 16;
					case System.Windows.Forms.ScrollBars.Horizontal:
						return tot_row_height + 16;
					default:
						return tot_row_height;
				}
			} catch (Exception) {
				return tot_row_height;
			}
		}

		public int CalcGridWidth(int num_of_cols, System.Windows.Forms.ScrollBars scroll_type)
		{
			int tot_col_width = 0;
			int i = 0;
			try {
				// Adds the first num_of_cols column widths and 18 for a vertical bar. For example,
				// widths 100 and 80 give 180, or 198 with Vertical.
				for (i = 0; i <= num_of_cols - 1; i++) {
					tot_col_width += m_objDataGridView.Columns[i].Width;
				}
				switch (scroll_type) {
					case System.Windows.Forms.ScrollBars.Both:
						return tot_col_width + 18;
					case System.Windows.Forms.ScrollBars.Vertical:
						return tot_col_width + 18;
					default:
						return tot_col_width;
				}
			} catch (Exception) {
				return tot_col_width;
			}
		}

		public void Sortable(int num_of_cols, DataGridViewColumnSortMode allow_sort )
		{
			int i = 0;
			// Each column has its own try, so a count larger than the column total only skips the
			// missing columns.
			for (i = 0; i <= num_of_cols - 1; i++) {
				try {
					m_objDataGridView.Columns[i].SortMode = allow_sort;
				} catch (Exception) {
				}
			}
		}

		//Removes column...
		public void RemoveColumn(int ColumnIndex)
		{
			// An index at or past the column count is ignored.
			if (this.m_objDataGridView.Columns.Count > ColumnIndex ) {
				this.m_objDataGridView.Columns.RemoveAt(ColumnIndex);
			}
		}

		public void RemoveColumn(string ColumnName)
		{
			// A name that no column has is ignored.
			if (this.m_objDataGridView.Columns.Contains(ColumnName) ) {
				this.m_objDataGridView.Columns.Remove(ColumnName);
			}
		}
	}
}
