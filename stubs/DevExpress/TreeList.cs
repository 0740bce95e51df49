// Stand-in for DevExpress.XtraTreeList (TreeList, its columns and nodes) over a WinForms TreeView.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.XtraTreeList.Columns;
using DevExpress.XtraTreeList.Nodes;

namespace DevExpress.XtraTreeList
{
	public enum TreeListState { Regular }
	public enum HitInfoType { Empty, Cell }

	public class TreeListHitInfo
	{
		public HitInfoType HitInfoType { get; internal set; }
		public TreeListNode Node { get; internal set; }
	}

	public class FocusedNodeChangedEventArgs : EventArgs
	{
		public FocusedNodeChangedEventArgs(TreeListNode oldNode, TreeListNode node) { OldNode = oldNode; Node = node; }
		public TreeListNode OldNode { get; private set; }
		public TreeListNode Node { get; private set; }
	}

	public delegate void FocusedNodeChangedEventHandler(object sender, FocusedNodeChangedEventArgs e);

	/// <summary>
	/// The behaviour, selection and view options are kept but never read in this stub; DevExpress
	/// applies them to dragging, editing and drawing.
	/// </summary>
	public class TreeListOptionsBehavior { public bool DragNodes { get; set; } public bool Editable { get; set; } = true; }
	public class TreeListOptionsSelection { public bool InvertSelection { get; set; } public bool UseIndicatorForSelection { get; set; } }
	public class TreeListOptionsView
	{
		public bool ShowColumns { get; set; } = true;
		public bool ShowHorzLines { get; set; } = true;
		public bool ShowIndicator { get; set; } = true;
		public bool ShowVertLines { get; set; } = true;
	}

	/// <summary>Root nodes of a TreeList.</summary>
	public class TreeListNodes
	{
		readonly TreeList m_tree;
		internal TreeListNodes(TreeList tree) { m_tree = tree; }
		public void Clear() { m_tree.MoveFocus(null); m_tree.RootNodes.Clear(); }
	}

	/// <summary>
	/// A tree whose nodes keep values by column field name and show the visible column's value.
	/// FocusedNodeChanged is raised at once on every change of the focused node.
	/// </summary>
	public class TreeList : TreeView, ISupportInitialize
	{
		TreeListNode m_focused;
		bool m_quiet;

		public TreeList()
		{
			HideSelection = false;
			Nodes = new TreeListNodes(this);
		}

		public List<TreeListColumn> Columns { get; } = new List<TreeListColumn>();
		public new TreeListNodes Nodes { get; private set; }
		internal TreeNodeCollection RootNodes { get { return base.Nodes; } }
		public TreeListOptionsBehavior OptionsBehavior { get; } = new TreeListOptionsBehavior();
		public TreeListOptionsSelection OptionsSelection { get; } = new TreeListOptionsSelection();
		public TreeListOptionsView OptionsView { get; } = new TreeListOptionsView();
		/// <summary>
		/// State is always Regular in this stub, even while a node is edited or dragged, unlike
		/// DevExpress.
		/// </summary>
		public TreeListState State { get { return TreeListState.Regular; } }

		public event FocusedNodeChangedEventHandler FocusedNodeChanged;

		/// <summary>
		/// Only this first visible column is shown, as the node's text, unlike a DevExpress
		/// TreeList, which shows each visible column as a cell.
		/// </summary>
		internal string DisplayField
		{
			get { return Columns.Where(c => c.Visible).OrderBy(c => c.VisibleIndex).Select(c => c.FieldName).FirstOrDefault(); }
		}

		public TreeListNode FocusedNode { get { return m_focused; } set { MoveFocus(value); } }

		public void SetFocusedNode(TreeListNode node) { MoveFocus(node); }

		/// <summary>Adds a node under parent, or at the root when parent is null.</summary>
		public TreeListNode AppendNode(object nodeData, TreeListNode parent)
		{
			// nodeData is ignored in this stub, so the new node starts with no values; DevExpress
			// fills the node's cells from it.
			TreeListNode node = new TreeListNode();
			(parent == null ? base.Nodes : parent.Nodes).Add(node);
			return node;
		}

		/// <summary>Removes the node; when it held the focus, nothing is focused afterwards.</summary>
		public void DeleteNode(TreeListNode node)
		{
			if (node == null) return;
			for (TreeNode n = m_focused; n != null; n = n.Parent)
				if (n == node) MoveFocus(null);
			m_quiet = true;
			try { node.Remove(); }
			finally { m_quiet = false; }
		}

		public TreeListHitInfo CalcHitInfo(Point pt)
		{
			TreeListNode node = GetNodeAt(pt) as TreeListNode;
			return new TreeListHitInfo { Node = node, HitInfoType = node == null ? HitInfoType.Empty : HitInfoType.Cell };
		}

		internal void MoveFocus(TreeListNode node)
		{
			m_quiet = true;
			try { SelectedNode = node; }
			finally { m_quiet = false; }
			SetFocused(node);
		}

		void SetFocused(TreeListNode node)
		{
			if (node == m_focused) return;
			TreeListNode old = m_focused;
			m_focused = node;
			if (FocusedNodeChanged != null) FocusedNodeChanged(this, new FocusedNodeChangedEventArgs(old, node));
		}

		protected override void OnAfterSelect(TreeViewEventArgs e)
		{
			base.OnAfterSelect(e);
			if (!m_quiet) SetFocused(SelectedNode as TreeListNode);
		}

		void ISupportInitialize.BeginInit() { }
		void ISupportInitialize.EndInit() { }
	}
}

namespace DevExpress.XtraTreeList.Columns
{
	public class TreeListColumn
	{
		int m_visibleIndex = -1;

		public string Caption { get; set; }
		public string FieldName { get; set; }
		public string Name { get; set; }

		/// <summary>A column is shown while its VisibleIndex is 0 or more.</summary>
		public bool Visible
		{
			get { return m_visibleIndex >= 0; }
			set { if (value != Visible) m_visibleIndex = value ? int.MaxValue : -1; }
		}

		public int VisibleIndex { get { return m_visibleIndex; } set { m_visibleIndex = value; } }
	}
}

namespace DevExpress.XtraTreeList.Nodes
{
	public class TreeListNode : TreeNode
	{
		readonly Dictionary<string, object> m_values = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);

		public TreeListNode ParentNode { get { return Parent as TreeListNode; } }

		/// <summary>Keeps value under the column's field name; the visible column's value is the node's text.</summary>
		public void SetValue(object columnID, object value)
		{
			string field = Field(columnID);
			m_values[field] = value;
			TreeList tree = TreeView as TreeList;
			if (tree != null && string.Equals(field, tree.DisplayField, StringComparison.OrdinalIgnoreCase))
				Text = Convert.ToString(value);
		}

		/// <summary>The value's ToString() for any column, shown or hidden; "" when none is set.</summary>
		public string GetDisplayText(object columnID)
		{
			object value;
			return m_values.TryGetValue(Field(columnID), out value) ? Convert.ToString(value) : "";
		}

		static string Field(object columnID)
		{
			TreeListColumn column = columnID as TreeListColumn;
			return column != null ? column.FieldName : Convert.ToString(columnID);
		}
	}
}
