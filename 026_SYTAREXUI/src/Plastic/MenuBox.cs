/*
 * Shows a fixed-height combo-style box displaying its Text. When a mouse press is released over
 * it, it pops up a context menu of MenuItems, placed so the current value lines up with the box.
 * Each item added to the menu gets a Click handler that copies the item's text into Text, calls
 * the DoItemClicked hook, raises Changed only if the text differed, then raises MenuItemClicked.
 * Mouse enter, leave, down and up flags feed the painted style.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using SYTAREX.UI.Services;
using SYTAREX.UI.Toolstrip;

namespace SYTAREX.UI.Plastic
{
	/// <summary>
	/// This control is used as a button on a property grid that brings up a popup menu for a user 
	/// to select from
	/// </summary>
	[DefaultEvent("Changed")]
	public class MenuBox : Control
	{
		private const int HEIGHT = 22;

		private bool _isMouseOver;
		private bool _isMouseDown;
		private ContextMenuStrip menu;
		private System.ComponentModel.IContainer components;
		private void ItemClicked(System.Object Sender, System.EventArgs E)
		{
			var value = ((ToolStripItem)Sender).Text;
			// Culture-sensitive, case-sensitive comparison; choosing the item already shown skips
			// Changed but still raises MenuItemClicked.
			var blnChanged = string.Compare(value, this.Text) != 0;
			this.Text = value;
			DoItemClicked();
			if (blnChanged && Changed != null)
			{
				Changed(this, value);
			}
			if (MenuItemClicked != null)
			{
				MenuItemClicked(this, (ToolStripItem)Sender);
			}
			Invalidate();
		}

		private void menu_ItemAdded(System.Object sender, ToolStripItemEventArgs e)
		{
			// Fires for each item added through MenuItems, so items become selectable without
			// further wiring.
			e.Item.Click += ItemClicked;
		}

		protected virtual void DoItemClicked()
		{
		}
		public override Size MaximumSize
		{
			get
			{
				return base.MaximumSize;
			}
			set
			{
				// Any requested height is replaced by 22, so the control can only grow sideways;
				// MinimumSize does the same.
				base.MaximumSize = new Size(value.Width, HEIGHT);
			}
		}

		public ToolStripItemCollection MenuItems
		{
			get { return menu.Items; }
		}

		public override Size MinimumSize
		{
			get
			{
				return base.MinimumSize;
			}
			set
			{
				base.MinimumSize = new Size(value.Width, HEIGHT);
			}
		}

		public event MenuItemClickedHandler MenuItemClicked;
		public delegate void MenuItemClickedHandler(object Sender, ToolStripItem Item);

		public event ChangedHandler Changed;
		public delegate void ChangedHandler(object Sender, string NewValue);


		/// <summary>
		/// This control is used as a button on a property grid that brings up a popup menu for a user 
		/// to select from
		/// </summary>
		public MenuBox()
		{
			SetStyle(ControlStyles.ResizeRedraw | ControlStyles.SupportsTransparentBackColor | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);

			InitializeComponent();
			MinimumSize = new Size(100, HEIGHT);
			MaximumSize = new Size(2000, HEIGHT);
			Height = HEIGHT;
			menu.Renderer = new PlasticToolStripRenderer();
		}

		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.menu = new System.Windows.Forms.ContextMenuStrip(this.components);
			this.SuspendLayout();
			// 
			// menu
			// 
			this.menu.Name = "menu";
			this.menu.ItemAdded += new System.Windows.Forms.ToolStripItemEventHandler(this.menu_ItemAdded);
			this.MaximumSize = new System.Drawing.Size(3000, 21);
			this.MinimumSize = new System.Drawing.Size(21, 23);
			this.Size = new System.Drawing.Size(21, 21);
			this.ResumeLayout(false);
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			ControlRenderHelper.DrawCombo(e.Graphics, ClientRectangle, ControlRenderHelper.StyleFromFlags(_isMouseOver, Enabled, _isMouseDown, false, false), null, Text, Font, true, StringAlignment.Near);
			PaintButtonContent(e);
		}

		protected virtual void PaintButtonContent(PaintEventArgs e)
		{
		}

		protected override void OnMouseEnter(EventArgs e)
		{
			base.OnMouseEnter(e);
			_isMouseOver = true;
			Invalidate();
		}

		protected override void OnMouseLeave(EventArgs e)
		{
			base.OnMouseLeave(e);
			_isMouseOver = false;
			Invalidate();
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown(e);
			_isMouseDown = true;
			Invalidate();
		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp(e);
			_isMouseDown = false;
			Invalidate();
			// _isMouseOver is cleared on leave, so releasing outside the box after pressing inside
			// shows no menu.
			if (_isMouseOver)
			{
				ShowMenu();
			}
		}
		public void ShowMenu()
		{
			// Clears all checks, checks the item matching Text and sums the heights of the items
			// above it. With three 22-pixel items and the third matching, yPos is 44, so the menu
			// opens 44 pixels plus its top padding above the box, with that item over it; with no
			// match it opens at the box's top.
			int yPos = 0;
			bool blnValueFound = false;
			foreach (ToolStripMenuItem t in menu.Items)
			{
				t.Checked = false;
			}
			foreach (ToolStripMenuItem t in menu.Items)
			{
				if (string.Compare(t.Text, Text) == 0)
				{
					t.Checked = true;
					blnValueFound = true;
					break;
				}
				yPos += t.Height;
			}
			if (!blnValueFound)
			{
				yPos = 0;
			}
			menu.Show(this, 0, -yPos - menu.Padding.Top);
		}
	}
}
