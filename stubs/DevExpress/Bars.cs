// Stand-in for DevExpress.XtraBars (bar manager, popup menu and its items) over a WinForms ContextMenuStrip.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevExpress.XtraBars
{
	public class ItemClickEventArgs : EventArgs
	{
		public ItemClickEventArgs(BarItem item) { Item = item; }
		public BarItem Item { get; private set; }
	}

	public delegate void ItemClickEventHandler(object sender, ItemClickEventArgs e);

	public class BarItem : Component
	{
		public string Caption { get; set; }
		public int Id { get; set; }
		public string Name { get; set; }
		public event ItemClickEventHandler ItemClick;
		public void PerformClick() { if (ItemClick != null) ItemClick(this, new ItemClickEventArgs(this)); }
	}

	public class BarButtonItem : BarItem { }

	public class LinkPersistInfo
	{
		public LinkPersistInfo(BarItem item) { Item = item; }
		public BarItem Item { get; private set; }
	}

	/// <summary>Holds no bars here: an empty, zero-sized control.</summary>
	public class BarDockControl : Control
	{
		public BarDockControl() { Size = Size.Empty; TabStop = false; }
	}

	/// <summary>
	/// Items, Form and MaxItemId are only stored, and BeginInit/EndInit do nothing in this stub,
	/// whereas the DevExpress BarManager builds and docks its bars on the given Form.
	/// </summary>
	public class BarManager : Component, ISupportInitialize
	{
		public BarManager(IContainer container) { if (container != null) container.Add(this); }
		public List<BarDockControl> DockControls { get; } = new List<BarDockControl>();
		public Control Form { get; set; }
		public List<BarItem> Items { get; } = new List<BarItem>();
		public int MaxItemId { get; set; }
		void ISupportInitialize.BeginInit() { }
		void ISupportInitialize.EndInit() { }
	}

	/// <summary>A context menu of its linked items' captions; choosing one raises that item's ItemClick.</summary>
	public class PopupMenu : Component, ISupportInitialize
	{
		readonly ContextMenuStrip m_menu = new ContextMenuStrip();

		public PopupMenu(IContainer container) { if (container != null) container.Add(this); }
		public List<LinkPersistInfo> LinksPersistInfo { get; } = new List<LinkPersistInfo>();
		public BarManager Manager { get; set; }
		public string Name { get; set; }

		/// <summary>Shows the menu at a screen point.</summary>
		public void ShowPopup(Point point)
		{
			m_menu.Items.Clear();
			foreach (LinkPersistInfo link in LinksPersistInfo)
			{
				BarItem item = link.Item;
				m_menu.Items.Add(item.Caption, null, delegate { item.PerformClick(); });
			}
			m_menu.Show(point);
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing) m_menu.Dispose();
			base.Dispose(disposing);
		}

		void ISupportInitialize.BeginInit() { }
		void ISupportInitialize.EndInit() { }
	}
}
