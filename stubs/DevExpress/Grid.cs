// Stand-in for DevExpress.XtraGrid (GridControl, GridView, GridColumn) over a WinForms DataGridView.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;

namespace DevExpress.XtraGrid
{
	/// <summary>
	/// Shows the rows of a DataTable in the columns of its GridView. Row handles are the grid's row
	/// indexes; the focused row is the grid's current row.
	/// </summary>
	public class GridControl : DataGridView
	{
		object m_source;
		BaseView m_view;
		bool m_quiet, m_built;
		internal int m_focused = -1;

		public GridControl()
		{
			AutoGenerateColumns = false;
			AllowUserToAddRows = false;
			AllowUserToDeleteRows = false;
			AllowUserToResizeRows = false;
			SelectionMode = DataGridViewSelectionMode.FullRowSelect;
			MultiSelect = false;
			BackgroundColor = SystemColors.Window;
			// Its own binding context, so the rows are there as soon as DataSource is set.
			BindingContext = new BindingContext();
		}

		public List<RepositoryItem> RepositoryItems { get; } = new List<RepositoryItem>();
		public List<BaseView> ViewCollection { get; } = new List<BaseView>();

		public BaseView MainView
		{
			get { return m_view; }
			set { m_view = value; if (value != null) value.GridControl = this; }
		}

		GridView View { get { return m_view as GridView; } }

		/// <summary>Setting it shows the new rows, focuses row 0 and raises FocusedRowChanged.</summary>
		public new object DataSource
		{
			get { return m_source; }
			set
			{
				m_source = value;
				BuildColumns();
				m_quiet = true;
				try { base.DataSource = value; }
				finally { m_quiet = false; }
				MoveFocus(RowCount > 0 ? 0 : -1, RowCount > 0);
			}
		}

		internal void MoveFocus(int handle, bool raiseAlways)
		{
			if (handle >= RowCount) handle = RowCount - 1;
			if (handle < 0) handle = -1;
			int column = Columns.Cast<DataGridViewColumn>().Where(c => c.Visible).Select(c => c.Index).DefaultIfEmpty(-1).First();
			m_quiet = true;
			try { CurrentCell = handle < 0 || column < 0 ? null : Rows[handle].Cells[column]; }
			finally { m_quiet = false; }
			SetFocused(handle, raiseAlways);
		}

		void SetFocused(int handle, bool raiseAlways)
		{
			int previous = m_focused;
			m_focused = handle;
			if ((handle != previous || raiseAlways) && View != null)
				View.RaiseFocusedRowChanged(new FocusedRowChangedEventArgs(previous, handle));
		}

		protected override void OnCurrentCellChanged(EventArgs e)
		{
			base.OnCurrentCellChanged(e);
			if (!m_quiet) SetFocused(CurrentCell == null ? -1 : CurrentCell.RowIndex, false);
		}

		internal DataRow GetDataRow(int handle)
		{
			DataRowView row = handle >= 0 && handle < RowCount ? Rows[handle].DataBoundItem as DataRowView : null;
			return row == null ? null : row.Row;
		}

		protected override void OnHandleCreated(EventArgs e) { BuildColumns(); base.OnHandleCreated(e); }

		/// <summary>One grid column per visible GridColumn, in VisibleIndex order, made once the form has set them up.</summary>
		void BuildColumns()
		{
			// Columns are built only once, at the first DataSource set or handle creation, so
			// GridColumns added or changed later are not shown, unlike a DevExpress GridView,
			// which updates its layout.
			if (m_built || View == null) return;
			m_built = true;
			RowHeadersVisible = View.OptionsView.ShowIndicator;
			foreach (GridColumn c in View.Columns.Where(c => c.Visible).OrderBy(c => c.VisibleIndex))
			{
				DataGridViewColumn column;
				RepositoryItemButtonEdit button = c.ColumnEdit as RepositoryItemButtonEdit;
				if (c.ColumnEdit is RepositoryItemCheckEdit)
					column = new DataGridViewCheckBoxColumn();
				else if (button != null && string.IsNullOrEmpty(c.FieldName))
					column = new DataGridViewButtonColumn { UseColumnTextForButtonValue = true, Text = Glyph(button) };
				else
					column = new DataGridViewTextBoxColumn();
				column.Tag = c;
				column.Name = c.Name;
				column.DataPropertyName = c.FieldName;
				column.HeaderText = c.OptionsColumn.ShowCaption ? c.Caption : "";
				column.Width = c.Width;
				// Columns share the grid's width in proportion to Width; fixed-width ones keep theirs.
				column.AutoSizeMode = c.OptionsColumn.FixedWidth ? DataGridViewAutoSizeColumnMode.None : DataGridViewAutoSizeColumnMode.Fill;
				column.FillWeight = c.Width;
				// Check boxes are toggled by OnCellClick, not by the grid's own editor.
				column.ReadOnly = !Editable(c) || c.ColumnEdit is RepositoryItemCheckEdit;
				column.SortMode = c.OptionsColumn.AllowSort != DefaultBoolean.False && column is DataGridViewTextBoxColumn
					? DataGridViewColumnSortMode.Automatic : DataGridViewColumnSortMode.NotSortable;
				column.Resizable = c.OptionsColumn.AllowSize && !c.OptionsColumn.FixedWidth ? DataGridViewTriState.True : DataGridViewTriState.False;
				Columns.Add(column);
			}
		}

		static string Glyph(RepositoryItemButtonEdit edit)
		{
			ButtonPredefines kind = edit.Buttons.Count > 0 ? edit.Buttons[0].Kind : ButtonPredefines.Combo;
			return kind == ButtonPredefines.Delete ? "X" : kind == ButtonPredefines.Right ? ">" : "...";
		}

		static bool Editable(GridColumn c) { return c.OptionsColumn.AllowEdit && !c.OptionsColumn.ReadOnly; }

		GridColumn ColumnAt(int index) { return index >= 0 ? Columns[index].Tag as GridColumn : null; }

		void Toggle(int handle, GridColumn c)
		{
			DataRow row = GetDataRow(handle);
			if (row == null || c == null || !(c.ColumnEdit is RepositoryItemCheckEdit) || !Editable(c)) return;
			object value = row[c.FieldName];
			row[c.FieldName] = !(value is bool && (bool)value);
		}

		protected override void OnCellClick(DataGridViewCellEventArgs e)
		{
			base.OnCellClick(e);
			GridColumn c = ColumnAt(e.ColumnIndex);
			if (e.RowIndex < 0 || c == null) return;
			Toggle(e.RowIndex, c);
			if (View != null) View.RaiseRowCellClick(new RowCellClickEventArgs(e.RowIndex, c));
		}

		protected override void OnKeyDown(KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Space && CurrentCell != null && !IsCurrentCellInEditMode)
				Toggle(CurrentCell.RowIndex, ColumnAt(CurrentCell.ColumnIndex));
			base.OnKeyDown(e);
		}

		protected override void OnEditingControlShowing(DataGridViewEditingControlShowingEventArgs e)
		{
			base.OnEditingControlShowing(e);
			e.Control.KeyDown -= EditorKeyDown;
			e.Control.KeyDown += EditorKeyDown;
		}

		// Enter ends an edit, writing the cell into its row (Mono's editor keeps Enter to itself).
		void EditorKeyDown(object sender, KeyEventArgs e) { if (e.KeyCode == Keys.Enter) e.Handled = EndEdit(); }

		protected override void OnCellEndEdit(DataGridViewCellEventArgs e)
		{
			base.OnCellEndEdit(e);
			// An edited cell goes into its DataRow at once.
			DataRowView row = e.RowIndex >= 0 && e.RowIndex < RowCount ? Rows[e.RowIndex].DataBoundItem as DataRowView : null;
			if (row != null && row.IsEdit) row.EndEdit();
		}

		protected override void OnDataError(bool displayErrorDialogIfNoHandler, DataGridViewDataErrorEventArgs e)
		{
			// A value the column cannot hold is dropped and the old one kept.
			base.OnDataError(false, e);
			e.ThrowException = false;
			e.Cancel = false;
			CancelEdit();
		}
	}
}

namespace DevExpress.XtraGrid.Columns
{
	public class OptionsColumn
	{
		public bool AllowEdit { get; set; } = true;
		public bool AllowFocus { get; set; } = true;
		public bool AllowSize { get; set; } = true;
		public bool AllowMove { get; set; } = true;
		public bool FixedWidth { get; set; }
		public bool ReadOnly { get; set; }
		public bool ShowCaption { get; set; } = true;
		/// <summary>
		/// AllowGroup, AllowMove and AllowFocus are kept but never read in this stub, while
		/// DevExpress applies them to grouping, column dragging and cell focus.
		/// </summary>
		public DefaultBoolean AllowGroup { get; set; }
		public DefaultBoolean AllowSort { get; set; }
	}

	public class OptionsColumnFilter { public bool AllowFilter { get; set; } = true; }

	public class GridColumn
	{
		int m_visibleIndex = -1;

		public string Caption { get; set; }
		public string FieldName { get; set; } = "";
		public string Name { get; set; }
		public int Width { get; set; } = 75;
		/// <summary>
		/// ToolTip, AppearanceCell and ShowButtonMode are stored but never used by the columns this
		/// stub builds, unlike DevExpress.
		/// </summary>
		public string ToolTip { get; set; }
		public RepositoryItem ColumnEdit { get; set; }
		public ShowButtonModeEnum ShowButtonMode { get; set; }
		public OptionsColumn OptionsColumn { get; } = new OptionsColumn();
		public OptionsColumnFilter OptionsFilter { get; } = new OptionsColumnFilter();
		public AppearanceObject AppearanceCell { get; } = new AppearanceObject();

		/// <summary>A column is shown while its VisibleIndex is 0 or more.</summary>
		public bool Visible
		{
			get { return m_visibleIndex >= 0; }
			set { if (value != Visible) m_visibleIndex = value ? int.MaxValue : -1; }
		}

		public int VisibleIndex { get { return m_visibleIndex; } set { m_visibleIndex = value; } }
	}
}

namespace DevExpress.XtraGrid.Views.Base
{
	public enum ShowButtonModeEnum { Default, ShowAlways }

	public class FocusedRowChangedEventArgs : EventArgs
	{
		public FocusedRowChangedEventArgs(int prevFocusedRowHandle, int focusedRowHandle)
		{
			PrevFocusedRowHandle = prevFocusedRowHandle;
			FocusedRowHandle = focusedRowHandle;
		}
		public int PrevFocusedRowHandle { get; private set; }
		public int FocusedRowHandle { get; private set; }
	}

	public delegate void FocusedRowChangedEventHandler(object sender, FocusedRowChangedEventArgs e);

	public class BaseView : Component, ISupportInitialize
	{
		public string Name { get; set; }
		public GridControl GridControl { get; set; }
		void ISupportInitialize.BeginInit() { }
		void ISupportInitialize.EndInit() { }
	}
}

namespace DevExpress.XtraGrid.Views.Grid
{
	public class GridOptionsView
	{
		/// <summary>
		/// ShowGroupPanel is never read here, so no group panel appears; a DevExpress GridView
		/// shows one by default.
		/// </summary>
		public bool ShowGroupPanel { get; set; } = true;
		public bool ShowIndicator { get; set; } = true;
	}

	public class GridOptionsFilter
	{
		public bool AllowColumnMRUFilterList { get; set; } = true;
		public bool AllowFilterEditor { get; set; } = true;
		public bool AllowMRUFilterList { get; set; } = true;
	}

	public class RowCellClickEventArgs : EventArgs
	{
		public RowCellClickEventArgs(int rowHandle, GridColumn column) { RowHandle = rowHandle; Column = column; }
		public int RowHandle { get; private set; }
		public GridColumn Column { get; private set; }
	}

	public delegate void RowCellClickEventHandler(object sender, RowCellClickEventArgs e);

	public class GridView : BaseView
	{
		public List<GridColumn> Columns { get; } = new List<GridColumn>();
		public GridOptionsView OptionsView { get; } = new GridOptionsView();
		public GridOptionsFilter OptionsFilter { get; } = new GridOptionsFilter();

		public event FocusedRowChangedEventHandler FocusedRowChanged;
		public event RowCellClickEventHandler RowCellClick;

		/// <summary>The focused row's handle, -1 for none; setting it moves the grid's current row.</summary>
		public int FocusedRowHandle
		{
			// No focused row reads as -1 here, whereas DevExpress reports
			// GridControl.InvalidRowHandle for it.
			get { return GridControl == null ? -1 : GridControl.m_focused; }
			set { if (GridControl != null) GridControl.MoveFocus(value, false); }
		}

		public DataRow GetDataRow(int rowHandle) { return GridControl == null ? null : GridControl.GetDataRow(rowHandle); }

		internal void RaiseFocusedRowChanged(FocusedRowChangedEventArgs e) { if (FocusedRowChanged != null) FocusedRowChanged(this, e); }
		internal void RaiseRowCellClick(RowCellClickEventArgs e) { if (RowCellClick != null) RowCellClick(this, e); }
	}
}
