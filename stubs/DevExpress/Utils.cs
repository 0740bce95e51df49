// Stand-in for DevExpress.Utils (ImageCollection, appearance and option enums) over plain WinForms.
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;

namespace DevExpress.Utils
{
	public enum DefaultBoolean { Default, True, False }
	public enum HorzAlignment { Default, Near, Center, Far }
	public enum FormatType { None, Numeric, DateTime, Custom }

	/// <summary>Placeholder for a serialized image list; the forms' resources hold null for it.</summary>
	public class ImageCollectionStreamer { }

	public class ImageCollection : Component, ISupportInitialize
	{
		public ImageCollection(IContainer container) { if (container != null) container.Add(this); }
		public ImageCollectionStreamer ImageStream { get; set; }
		public ImageItems Images { get; } = new ImageItems();
		void ISupportInitialize.BeginInit() { }
		void ISupportInitialize.EndInit() { }

		public class ImageItems : List<Image>
		{
			// Image names are not used; any index is accepted, also on the empty placeholder collection.
			public void SetKeyName(int index, string name) { }
		}
	}

	public class AppearanceOptions
	{
		public bool UseFont { get; set; }
		public bool UseBackColor { get; set; }
		public bool UseTextOptions { get; set; }
	}

	public class TextOptions { public HorzAlignment HAlignment { get; set; } }

	public class AppearanceObject
	{
		public Font Font { get; set; }
		public Color BackColor { get; set; }
		public AppearanceOptions Options { get; } = new AppearanceOptions();
		public TextOptions TextOptions { get; } = new TextOptions();
	}
}
