/*
 * A fixed-height picker control paints its face through ControlRenderHelper and opens a drop-down
 * when clicked. The hover, pressed and read-only flags kept by the mouse handlers and the ReadOnly
 * property feed the paint style, so each change triggers Invalidate. On click, ShowDropDown
 * creates a content control from DropdownContentType once, wraps it in a Popup and shows it below
 * the picker. Subclasses shape the content through the three virtual hooks, and the control
 * disposes the content and popup it creates. A designer adds a text baseline snap line.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Windows.Forms.Design.Behavior;
using SYTAREX.UI.Extensions;
using SYTAREX.UI.Popups;

namespace SYTAREX.UI.Lists
{
	[Designer(typeof(ComboPickerBaseDesigner))]
	public abstract class CustomPickerBase : Control
	{
		IContainer components;

		/// <summary>
		/// Every size limit is forced to this height by the MinimumSize and MaximumSize overrides,
		/// so only the width can vary.
		/// </summary>
		const int HEIGHT = 22;

		protected bool _isReadOnly;
		protected bool _isMouseDown;
		protected bool _isMouseOver;
		protected Image _image;
		protected Control _dropdownContent;
		protected Popup _popup;
		protected Type _dropdownContentType;

		public event SimpleEventHandler BeforeDropDown;
		public event SimpleEventHandler Changed;

		protected override void OnPaint(PaintEventArgs e)
		{
			ControlRenderHelper.DrawPicker(e.Graphics, ClientRectangle,
				ControlRenderHelper.StyleFromFlags(_isMouseOver, Enabled, _isMouseDown, false, _isReadOnly), _image,
				Text, Font, true);
		}

		public void ClosePopup()
		{
			_popup.Close();
			Invalidate();
		}

		public void HideDropDown()
		{
			_popup?.Hide();
		}

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Type DropdownContentType
		{
			get => _dropdownContentType;
			set => _dropdownContentType = value;
		}

		public virtual Image Image
		{
			get => _image;
			set
			{
				_image = value;
				Invalidate();
			}
		}

		public bool ReadOnly
		{
			get => _isReadOnly;
			set
			{
				_isReadOnly = value;
				Invalidate();
			}
		}

		/// <summary>
		/// InitializeComponent runs first, and the limits set after it pass through the overrides,
		/// which pin the height to HEIGHT.
		/// </summary>
		public CustomPickerBase()
		{
			SetStyle(ControlStyles.UserPaint | ControlStyles.ResizeRedraw | ControlStyles.AllPaintingInWmPaint | ControlStyles.DoubleBuffer, true);

			InitializeComponent();

			MinimumSize = new Size(100, HEIGHT);
			MaximumSize = new Size(2000, HEIGHT);
			Height = HEIGHT;
		}

		void InitializeComponent()
		{
			SuspendLayout();

			BackColor = SystemColors.Window;
			Cursor = Cursors.Arrow;
			MaximumSize = new Size(2000, 23);
			MinimumSize = new Size(21, 23);
			Size = new Size(150, 21);

			ResumeLayout(false);
		}

		/// <summary>
		/// Disposes the lazily created popup and content, detaching Closed before disposing the
		/// popup; any exception during disposal is swallowed.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			try
			{
				if (disposing && components != null) components.Dispose();
				if (disposing)
				{
					if (_popup != null)
					{
						_popup.Closed -= _popup_Closed;
						_popup.Dispose();
					}
					_dropdownContent?.Dispose();
				}
				base.Dispose(disposing);
			}
			catch
			{ }
		}

		/// <summary>
		/// Widths below the current Height are ignored and the height is always replaced by HEIGHT:
		/// on a 22-high control, (50, 40) becomes (50, 22), while (10, 40) leaves the limit
		/// unchanged.
		/// </summary>
		public override Size MinimumSize
		{
			get => base.MinimumSize;
			set
			{
				if (value.Width < Height)
					return;
				base.MinimumSize = new Size(value.Width, HEIGHT);
			}
		}

		public override Size MaximumSize
		{
			get => base.MaximumSize;
			set
			{
				if (value.Width < Height)
					return;
				base.MaximumSize = new Size(value.Width, HEIGHT);
			}
		}

		protected override void OnClick(EventArgs e)
		{
			base.OnClick(e);
			ShowDropDown();
		}

		/// <summary>
		/// The content control and its popup are built only on the first call with a
		/// DropdownContentType set and are then reused, so later calls rerun only the hooks and
		/// ShowBelow.
		/// </summary>
		protected virtual void ShowDropDown()
		{
			if (_isReadOnly)
				return;

			// Runs after the read-only check, so the parent popup is only told to stay open when
			// a drop-down appears.
			this.KeepParentPopupOpen();

			// Raised before the lazy creation below, so on the first drop-down no content exists
			// yet.
			BeforeDropDown?.Invoke(this);

			if (DropdownContentType != null && _dropdownContent == null)
			{
				_dropdownContent = (Control) Activator.CreateInstance(DropdownContentType);
				((_dropdownContent as ICustomPickerDropDown))?.InitDropDown(this);
				InitDropDownContent(_dropdownContent);
				_popup = new Popup(_dropdownContent);
				_popup.Closed += _popup_Closed;
				_popup.ResizeContents();
			}

			OnBeforeDropDown(_dropdownContent);
			_popup.ShowBelow(this);
			OnAfterDropDown();
		}

		internal protected void RaiseChanged()
		{
			Changed?.Invoke(this);
		}

		/// <summary>
		/// Releases the parent-popup hold taken in ShowDropDown each time this popup closes.
		/// </summary>
		void _popup_Closed(object sender, ToolStripDropDownClosedEventArgs e)
		{
			this.KeepParentPopupOpen(false);
		}

		protected virtual void InitDropDownContent(Control content) { }
		protected virtual void OnBeforeDropDown(Control content) { }
		protected virtual void OnAfterDropDown() { }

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
			// Only an editable picker shows the pressed look, while OnMouseUp clears the flag in
			// every case.
			if(!_isReadOnly)
				_isMouseDown = true;

			Invalidate();
		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp(e);
			_isMouseDown = false;
			Invalidate();
		}
	}

	public class ComboPickerBaseDesigner : ControlDesigner
	{
		public override IList SnapLines
		{
			get
			{
				var snapLines = base.SnapLines;
				snapLines.Add(new SnapLine(SnapLineType.Baseline, 15));
				return snapLines;
			}
		}
	}
}
