// Stand-in for the DevExpress.XtraEditors types MusicHelper uses (forms, message box, containers, buttons,
// look-up edit, repository items) over plain WinForms controls.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraEditors
{
	public class XtraForm : Form { }

	public static class XtraMessageBox
	{
		public static DialogResult Show(string text) { return MessageBox.Show(text); }
		public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon)
		{ return MessageBox.Show(text, caption, buttons, icon); }
		public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton defaultButton)
		{ return MessageBox.Show(text, caption, buttons, icon, defaultButton); }
	}

	public enum SplitFixedPanel { None, Panel1, Panel2 }

	/// <summary>Two panels side by side; SplitterPosition is the width of the fixed panel.</summary>
	public class SplitContainerControl : SplitContainer, ISupportInitialize
	{
		SplitFixedPanel m_fixed;
		int m_position = -1;

		public SplitContainerControl()
		{
			FixedPanel = SplitFixedPanel.Panel1;
			SplitterMoved += delegate
			{
				// A splitter dragged by the user keeps its new place.
				if (Control.MouseButtons == MouseButtons.Left)
					m_position = m_fixed == SplitFixedPanel.Panel2 ? Width - SplitterWidth - SplitterDistance : SplitterDistance;
			};
		}

		public new SplitFixedPanel FixedPanel
		{
			get { return m_fixed; }
			set { m_fixed = value; base.FixedPanel = (System.Windows.Forms.FixedPanel)value; ApplyPosition(); }
		}

		public int SplitterPosition
		{
			get { return m_position; }
			set { m_position = value; ApplyPosition(); }
		}

		void ApplyPosition()
		{
			int distance = m_fixed == SplitFixedPanel.Panel2 ? Width - SplitterWidth - m_position : m_position;
			int max = Width - SplitterWidth - Panel2MinSize;
			if (m_position >= 0 && max >= Panel1MinSize) SplitterDistance = Math.Max(Panel1MinSize, Math.Min(distance, max));
		}

		protected override void OnSizeChanged(EventArgs e) { base.OnSizeChanged(e); ApplyPosition(); }

		void ISupportInitialize.BeginInit() { }
		void ISupportInitialize.EndInit() { }
	}

	/// <summary>A panel with a caption bar across its top; docked children fill the space below it.</summary>
	public class GroupControl : Panel, ISupportInitialize
	{
		public GroupControl()
		{
			Padding = new Padding(2, 22, 2, 2);
			SetStyle(ControlStyles.ResizeRedraw | ControlStyles.OptimizedDoubleBuffer, true);
		}

		public AppearanceObject AppearanceCaption { get; } = new AppearanceObject();

		public override string Text { get { return base.Text; } set { base.Text = value; Invalidate(); } }

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			e.Graphics.FillRectangle(SystemBrushes.ControlDark, 0, 0, Width, 20);
			e.Graphics.DrawRectangle(SystemPens.ControlDark, 0, 0, Width - 1, Height - 1);
			TextRenderer.DrawText(e.Graphics, Text, AppearanceCaption.Font ?? Font, new Rectangle(6, 0, Width - 8, 20),
				SystemColors.ControlLightLight, TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis);
		}

		void ISupportInitialize.BeginInit() { }
		void ISupportInitialize.EndInit() { }
	}

	public class PanelControl : Panel, ISupportInitialize
	{
		public PanelControl() { BorderStyle = BorderStyle.FixedSingle; }
		void ISupportInitialize.BeginInit() { }
		void ISupportInitialize.EndInit() { }
	}

	public class LabelControl : Label
	{
		public LabelControl() { AutoSize = true; }
		/// <summary>
		/// Appearance is stored but never applied to the label in this stub, whereas DevExpress
		/// uses its font and colours when they are set.
		/// </summary>
		public AppearanceObject Appearance { get; } = new AppearanceObject();
	}

	public class SimpleButton : Button
	{
		bool m_painting;

		readonly System.Windows.Forms.ToolTip m_toolTip = new System.Windows.Forms.ToolTip();

		/// <summary>
		/// The image collection is kept but never drawn on the button in this stub, whereas a
		/// DevExpress SimpleButton shows the image picked from it.
		/// </summary>
		public new ImageCollection ImageList { get; set; }
		/// <summary>Shown when the mouse rests on the button.</summary>
		public string ToolTip { get { return m_toolTip.GetToolTip(this); } set { m_toolTip.SetToolTip(this, value); } }

		// Mono's button drops a caption that does not fit its height with padding (the forms' buttons are
		// 21 pixels high), so the button is drawn without it and the caption is drawn here.
		public override string Text { get { return m_painting ? "" : base.Text; } set { base.Text = value; } }

		protected override void OnPaint(PaintEventArgs e)
		{
			m_painting = true;
			try { base.OnPaint(e); }
			finally { m_painting = false; }
			TextRenderer.DrawText(e.Graphics, Text, Font, ClientRectangle, Enabled ? ForeColor : SystemColors.GrayText,
				TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.SingleLine);
		}
	}

	/// <summary>
	/// A drop-down list of the rows of Properties.DataSource showing DisplayMember. EditValue is the
	/// ValueMember cell of the picked row, null until a row is picked.
	/// </summary>
	public class LookUpEdit : ComboBox
	{
		readonly List<object> m_values = new List<object>();
		object m_value;
		bool m_filling;

		public LookUpEdit()
		{
			DropDownStyle = ComboBoxStyle.DropDownList;
			Properties = new RepositoryItemLookUpEdit { Owner = this };
		}

		public RepositoryItemLookUpEdit Properties { get; private set; }

		public event EventHandler EditValueChanged;

		public object EditValue { get { return m_value; } set { SetEditValue(value); } }

		/// <summary>Refills the list from DataSource; the value is kept while a row still holds it, else it becomes null.</summary>
		internal void Rebind()
		{
			m_filling = true;
			BeginUpdate();
			Items.Clear();
			m_values.Clear();
			DataView view = Properties.DataSource as DataView;
			if (view == null && Properties.DataSource is DataTable) view = ((DataTable)Properties.DataSource).DefaultView;
			if (view != null)
			{
				foreach (DataRowView row in view)
				{
					m_values.Add(Cell(row, Properties.ValueMember));
					Items.Add(Convert.ToString(Cell(row, Properties.DisplayMember)));
				}
			}
			EndUpdate();
			m_filling = false;
			SetEditValue(IndexOf(m_value) >= 0 ? m_value : null);
		}

		static object Cell(DataRowView row, string member)
		{
			return string.IsNullOrEmpty(member) ? row[0] : row[member];
		}

		int IndexOf(object value)
		{
			for (int i = 0; value != null && i < m_values.Count; i++)
				if (Same(m_values[i], value)) return i;
			return -1;
		}

		static bool Same(object a, object b)
		{
			return a == null ? b == null : b != null && (a.Equals(b) || a.ToString() == b.ToString());
		}

		void SetEditValue(object value)
		{
			m_filling = true;
			SelectedIndex = IndexOf(value);
			m_filling = false;
			if (Same(value, m_value)) return;
			m_value = value;
			if (EditValueChanged != null) EditValueChanged(this, EventArgs.Empty);
		}

		protected override void OnSelectedIndexChanged(EventArgs e)
		{
			base.OnSelectedIndexChanged(e);
			if (!m_filling && SelectedIndex >= 0) SetEditValue(m_values[SelectedIndex]);
		}
	}
}

namespace DevExpress.XtraEditors.Controls
{
	public enum ButtonPredefines { Combo, Delete, Right }
	public enum StyleIndeterminate { Grayed, Checked, Unchecked }

	public class EditorButton
	{
		public EditorButton(ButtonPredefines kind) { Kind = kind; }
		public ButtonPredefines Kind { get; set; }
	}

	public class LookUpColumnInfo
	{
		public LookUpColumnInfo(string fieldName, string caption) { FieldName = fieldName; Caption = caption; }
		/// <summary>
		/// This overload drops the width, format, visibility and alignment in this stub; the
		/// DevExpress class keeps them.
		/// </summary>
		public LookUpColumnInfo(string fieldName, string caption, int width, FormatType formatType, string formatString,
			bool visible, HorzAlignment alignment) : this(fieldName, caption) { }
		public string FieldName { get; set; }
		public string Caption { get; set; }
	}
}

namespace DevExpress.XtraEditors.Repository
{
	public class RepositoryItem : Component, ISupportInitialize
	{
		public string Name { get; set; }
		public bool AutoHeight { get; set; }
		void ISupportInitialize.BeginInit() { }
		void ISupportInitialize.EndInit() { }
	}

	public class RepositoryItemButtonEdit : RepositoryItem
	{
		public List<EditorButton> Buttons { get; } = new List<EditorButton>();
	}

	/// <summary>A check box in a grid column; a click writes the toggled Boolean into the bound row.</summary>
	public class RepositoryItemCheckEdit : RepositoryItem
	{
		public StyleIndeterminate NullStyle { get; set; }
	}

	public class RepositoryItemLookUpEdit : RepositoryItemButtonEdit
	{
		object m_source;
		string m_display, m_value;
		internal LookUpEdit Owner;

		public object DataSource { get { return m_source; } set { m_source = value; Changed(); } }
		public string DisplayMember { get { return m_display; } set { m_display = value; Changed(); } }
		public string ValueMember { get { return m_value; } set { m_value = value; Changed(); } }
		/// <summary>
		/// NullText and Columns are kept but never shown in this stub; DevExpress shows NullText
		/// while the value is empty and lists the columns in the drop-down.
		/// </summary>
		public string NullText { get; set; }
		public List<LookUpColumnInfo> Columns { get; } = new List<LookUpColumnInfo>();

		void Changed() { if (Owner != null) Owner.Rebind(); }
	}
}
