/*
 * Places a DateTimePicker over a cell of a DataGridView and keeps it aligned with that cell. After
 * initialize supplies the grid and the table, CreatePicker sizes the picker to the cell and
 * records the cell's row and column under a running count. It then tags the picker with that
 * count, adds it to the grid's child controls and calls DrawPicker. DrawPicker gets the cell's
 * on-screen position from CellX and CellY. These add up column widths or row heights and subtract
 * the current scroll offset, which they read from the grid's scroll bar controls.
 */
using Microsoft.VisualBasic;
using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using DalnoMex;
namespace DalnoMex
{
	public class DateTimePickerCell
	{
		private System.Windows.Forms.DataGridView datagrid;
		private System.Data.DataTable datatable;
		private int combocount;
		private int[] comboCellRow;
		private int[] comboCellColumn;

		/// <summary>
		/// Replaces both references with new empty objects; initialize later overwrites them with
		/// the caller's grid and table.
		/// </summary>
		public void DateTimePickerCell_Renamed()
		{
			datagrid = new System.Windows.Forms.DataGridView();
			datatable = new System.Data.DataTable();
		}

		public void initialize(System.Windows.Forms.DataGridView datagrid, System.Data.DataTable datatable)
		{
			this.datagrid = datagrid;
			this.datatable = datatable;
			// The record arrays start one longer than the table's row and column counts, and
			// CreatePicker grows them when the count reaches their length. For example, a 2-row
			// table gives 3 row slots, and a fourth picker resizes the array to 4.
			comboCellRow = new int[datatable.Rows.Count + 1];
			comboCellColumn = new int[datatable.Columns.Count + 1];
		}

		private System.Windows.Forms.DateTimePicker combo = new System.Windows.Forms.DateTimePicker();

		public void CreatePicker(int row, int column)
		{
			int width = 0;
			int height = 0;
			width = datagrid.Rows[row].Cells[column].Size.Width;
			height = datagrid.Rows[row].Cells[column].Size.Height;
			// The same picker instance is reused on every call, so its tag is overwritten with the
			// latest count: "c0" on the first call, "c1" on the second.
			combo.Tag = Convert.ToString("c" + combocount.ToString());
			if (combocount >= comboCellRow.Length) {
				Array.Resize(ref comboCellRow, combocount + 1);
			}
			comboCellRow[combocount] = row;
			if (combocount >= comboCellColumn.Length) {
				Array.Resize(ref comboCellColumn, combocount + 1);
			}
			comboCellColumn[combocount] = column;
			combocount++;
			combo.Size = new Size(width, height);
			datagrid.Controls.Add(combo);
			DrawPicker(ref combo, row, column);
		}

		public void DrawPicker(ref System.Windows.Forms.DateTimePicker combo, int row, int column)
		{
			// A row whose top has scrolled above the column headers is hidden rather than drawn
			// over the headers.
			if (CellY(row, column) < datagrid.ColumnHeadersHeight) {
				combo.Hide();
			} else {
				combo.Refresh();
				combo.Show();
				if (CellX(row, column) > 0) {
					combo.Size = new Size(datagrid.Columns[column].Width, datagrid.Rows[row].Height);
					combo.Location = new Point(CellX(row, column) + datagrid.RowHeadersWidth, CellY(row, column));
				}
				if (!(CellX(row, column) > 0)) {
					// When the column's left edge is at or left of the visible area, the width
					// shrinks to the next column's X, which is the part still on screen. For
					// example, a 100-pixel column whose successor starts at 30 gets width 30.
					combo.Size = new Size(datagrid.Columns[column].Width - (datagrid.Columns[column].Width - CellX(row, column + 1)), datagrid.Rows[row].Height);
					combo.Location = new Point(datagrid.RowHeadersWidth, CellY(row, column));
				}
				combo.Refresh();
				combo.Show();
			}
		}

		private int CellX(int row, int column)
		{
			int width = 0;
			int intControlsPosition = 0;
			int ScrollValue = 0;
			string strScrollBarControl = null;
			intControlsPosition = 0;
			strScrollBarControl = datagrid.Controls[intControlsPosition].ToString();
			while ((strScrollBarControl.IndexOf("HScr") + 1 == 0)) {
				strScrollBarControl = datagrid.Controls[intControlsPosition].ToString();
				intControlsPosition = intControlsPosition + 1;
			}
			// The scroll bar's text contains "Value: n"; skipping the 6-character label and its
			// space leaves the substring starting at the number.
			intControlsPosition = strScrollBarControl.IndexOf("Value:") + 1 + 7;
			ScrollValue = Convert.ToInt32(strScrollBarControl.Substring(intControlsPosition - 1));
			// Sums the widths of all columns left of the target. For example, widths 80 and 60 for
			// column 2 give 140, and a scroll value of 50 brings the result to 90.
			if (column > 0) {
				intControlsPosition = 0;
				for (; intControlsPosition < column; intControlsPosition++) {
					width = width + datagrid.Columns[intControlsPosition].Width;
				}
			}
			width = width - ScrollValue;
			return width;
		}

		private int CellY(int row, int column)
		{
			int height = 0;
			int intControlsPosition = 0;
			int ScrollValue = 0;
			string strScrollBarControl = null;
			intControlsPosition = 0;
			strScrollBarControl = datagrid.Controls[intControlsPosition].ToString();
			while ((strScrollBarControl.IndexOf("VScr") + 1 == 0)) {
				strScrollBarControl = datagrid.Controls[intControlsPosition].ToString();
				intControlsPosition = intControlsPosition + 1;
			}
			intControlsPosition = strScrollBarControl.IndexOf("Value:") + 1 + 7;
			ScrollValue = Convert.ToInt32(strScrollBarControl.Substring(intControlsPosition - 1));
			// Starts below the header row and adds the height of every row above the target before
			// subtracting the vertical scroll value.
			height = datagrid.Columns[0].HeaderCell.Size.Height;
			if (row > 0) {
				intControlsPosition = 0;
				for (; intControlsPosition < row; intControlsPosition++) {
					height = height + datagrid.Rows[intControlsPosition].Height;
				}
			}
			height = height - ScrollValue;
			return height;
		}

		public System.Windows.Forms.DateTimePicker comboInControls(string combotag)
		{
			int intCount = 0;
			bool lookingForControls = false;
			System.Windows.Forms.DateTimePicker strCombo = null;
			lookingForControls = true;
			strCombo = new System.Windows.Forms.DateTimePicker();
			// Walks the grid's child controls by index until one has Tag text equal to combotag,
			// then returns that control cast to a picker.
			while (lookingForControls) {
				if (datagrid.Controls[intCount].Tag != null) {
					if (datagrid.Controls[intCount].Tag.ToString() == combotag) {
						lookingForControls = false;
						strCombo = (System.Windows.Forms.DateTimePicker)datagrid.Controls[intCount];
					} else {
						intCount++;
					}
				} else {
					intCount++;
				}
			}
			return strCombo;
		}

		public string Count {
			get { return combocount.ToString(); }
		}

		public System.Windows.Forms.DateTimePicker TheDateTimePicker {
			get { return combo; }
			set { combo = value; }
		}

		/// <summary>
		/// number is the zero-based call order of CreatePicker; GetComboCellColumn returns the
		/// matching column.
		/// </summary>
		public int GetComboCellRow(int number)
		{
			return comboCellRow[number];
		}

		public int GetComboCellColumn(int number)
		{
			return comboCellColumn[number];
		}
	}
}
