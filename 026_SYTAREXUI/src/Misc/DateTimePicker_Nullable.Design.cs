/*
 * NullableCalendarHost wraps a MonthCalendar and re-raises its DateSelected event.
 * NullableDateTimePicker adds a "no date" state to DateTimePicker: the _isNull flag decides what
 * is shown, and setFormat turns that flag into the base CustomFormat, so a null date displays
 * NullText in place of a date. A hidden read-only TextBox copies the picker's layout and takes its
 * place when ReadOnly is set. EndInit puts that TextBox into the picker's parent and hooks the
 * nearest Form or UserControl ancestor's Load event. Value, ValueInt, keystrokes, dropdown close
 * and native notifications all end in the null flag and setFormat. Because initializing starts
 * true, setVisibility and OnParentChanged do nothing until EndInit has run.
 */
using System;
using System.ComponentModel;
using System.Globalization;
using System.Windows.Forms;
using System.Drawing;

namespace SYTAREX.UI.Misc
{
	public partial class NullableCalendarHost : UserControl
	{
		private System.Windows.Forms.MonthCalendar calendar;

		private System.ComponentModel.IContainer components = null;

		public NullableCalendarHost()
		{
			InitializeComponent();
		}

		private void InitializeComponent()
		{
			this.calendar = new System.Windows.Forms.MonthCalendar();
			this.SuspendLayout();
			// 
			// calendar
			// 
			this.calendar.Dock = System.Windows.Forms.DockStyle.Fill;
			this.calendar.Location = new System.Drawing.Point(0, 0);
			this.calendar.Name = "calendar";
			this.calendar.TabIndex = 0;
			this.calendar.DateSelected += new System.Windows.Forms.DateRangeEventHandler(this.calendar_DateSelected);
			// 
			// NullableCalendarHost
			// 
			this.Controls.Add(this.calendar);
			this.Name = "NullableCalendarHost";
			this.Size = new System.Drawing.Size(227, 162);
			this.ResumeLayout(false);

		}

		public DateTime SelectionStart
		{
			get { return calendar.SelectionStart; }
			set { calendar.SelectionStart = value; }
		}

		public event DateRangeEventHandler DateSelected;

		/// <summary>
		/// Forwards the calendar's event unchanged, so sender is the inner MonthCalendar and not
		/// this host.
		/// </summary>
		private void calendar_DateSelected(object sender, DateRangeEventArgs e)
		{
			if (DateSelected != null)
				DateSelected(sender, e);
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing)
				components?.Dispose();

			base.Dispose(disposing);
		}

	} // partial class NullableCalendarHost





	#region ...client code...

	public class NullableDateTimePicker : DateTimePicker, System.ComponentModel.ISupportInitialize
	{
	#region --- private & protected members ---

		/// <summary>
		/// Format requested by callers; base.Format stays Custom so the picker always renders
		/// through base.CustomFormat.
		/// </summary>
		private DateTimePickerFormat _Format;
		/// <summary>
		/// Pattern used only while _Format is Custom.
		/// </summary>
		private string _CustomFormat;
		private bool _readOnly = false;
		private bool _tabStopWhenReadOnly = false;
		private TextBox _textBox;
		private bool _isNull = false;
		private string _nullText = string.Empty;
		private bool _visible = true;
		/// <summary>
		/// Starts true, so visibility switching and reparenting stay off until EndInit clears it.
		/// </summary>
		private bool initializing = true;

		#endregion

		#region --- construction ---

		public NullableDateTimePicker()
			: base()
		{
			initTextBox();
			// Fixing the base format at Custom lets setFormat swap in either a culture date
			// pattern or the quoted NullText.
			base.Format = DateTimePickerFormat.Custom;
			this._Format = DateTimePickerFormat.Long;

			// Needed so you can offer new NullText in base.Format
			{
				setFormat();
			}
		}

		#endregion

		#region --- override methods ---

		public void BeginInit()
		{
			initializing = true;
		}

		protected override void OnCloseUp(EventArgs eventargs)
		{
			// Routes the picked date back through Value so that choosing a date from the dropdown
			// clears the null state.
			Value = base.Value;
			base.OnCloseUp(eventargs);
		}

		public void EndInit()
		{
			// Gives the picker a defined date before any value is assigned.
			base.Value = DateTime.Today;
			initializing = false;

			if (this.DesignMode) return;

			// The exact type is compared, so a class derived from TableLayoutPanel falls through
			// to the plain-parent branch.
			if (this.Parent.GetType() == typeof(System.Windows.Forms.TableLayoutPanel))
			{
				TableLayoutPanelCellPosition pos = ((System.Windows.Forms.TableLayoutPanel)this.Parent).GetPositionFromControl(this);
				((System.Windows.Forms.TableLayoutPanel)this.Parent).Controls.Add(_textBox, pos.Column, pos.Row);
				((System.Windows.Forms.TableLayoutPanel)this.Parent).SetColumnSpan(_textBox, ((System.Windows.Forms.TableLayoutPanel)this.Parent).GetColumnSpan(this));
				_textBox.Anchor = this.Anchor;

			}
			else if (this.Parent.GetType() == typeof(FlowLayoutPanel))
			{
				((FlowLayoutPanel)this.Parent).Controls.Add(_textBox);
				((FlowLayoutPanel)this.Parent).Controls.SetChildIndex(_textBox, ((FlowLayoutPanel)this.Parent).Controls.IndexOf(this));
				_textBox.Anchor = this.Anchor;
			}
			else
			{
				_textBox.Parent = this.Parent;
				_textBox.Anchor = this.Anchor;
			}


			Control owner = this;
			bool foundOwner = false;
			do
			{
				owner = owner.Parent;
				// IsSubclassOf matches derived types only, so an ancestor whose type is exactly
				// UserControl or Form is passed over and the walk goes on upward.
				if (owner.GetType().IsSubclassOf(typeof(System.Windows.Forms.UserControl)))
				{
					((System.Windows.Forms.UserControl)owner).Load += new System.EventHandler(this.owner_Load);
					foundOwner = true;
				}
				else if (owner.GetType().IsSubclassOf(typeof(System.Windows.Forms.Form)))
				{
					((System.Windows.Forms.Form)owner).Load += new System.EventHandler(this.owner_Load);
					foundOwner = true;
				}
			}
			while (!foundOwner);

		}

		private void owner_Load(object sender, System.EventArgs e)
		{
			// Applies the ReadOnly and Visible choice once the owner has loaded and the TextBox
			// has a parent.
			setVisibility();
		}

		#endregion

		#region --- properties ---

		public Boolean IsDateNull
		{
			get
			{
				return _isNull;
			}
		}

		public DateTime ValueDate
		{
			get
			{
				// A null date reports today's date here, whereas Value reports null.
				if (_isNull)
					return DateTime.Today;
				else
					return base.Value;
			}
		}
		public int ValueInt
		{
			set
			{
				// Zero is the null marker in both directions of this property.
				if (value == 0)
				{
					_isNull = true;
				}
				else
				{
					try
					{
						_isNull = false;
						// Appending zeros guarantees the substrings exist; a short value such as
						// 123 becomes "12300000000", giving year 1230 and month 00, which DateTime
						// rejects, so the catch marks the date null.
						string S = value.ToString() + "00000000";
						int Year = System.Int32.Parse(S.Substring(0, 4));
						int Month = System.Int32.Parse(S.Substring(4, 2));
						int Day = System.Int32.Parse(S.Substring(6, 2));
						base.Value = new DateTime(Year, Month, Day);
					}
					catch
					{
						_isNull = true;
					}
				}
				setFormat();
				// The TextBox shows whatever the new format renders, which is the quoted NullText
				// when null.
				_textBox.Text = base.Value.ToString(base.CustomFormat);
				// Invalidate
				this.Invalidate();
				Changed?.Invoke(this);
			}
			get
			{
				if (_isNull)
					return 0;
				else
					return Int32.Parse(base.Value.ToString("yyyyMMdd"));
			}
		}
		public event SimpleEventHandler Changed;

		new public object Value
		{
			get
			{
				if (_isNull)
					return null;
				else
					return base.Value;
			}
			set
			{
				try
				{
					// Null, DBNull and anything whose string form is empty all count as "no date";
					// ValueChanged is raised only on the change from a date to null.
					if (value == null || value == System.DBNull.Value || string.IsNullOrEmpty(SYTAREX.Services.SafeDataCaster.ToString(value, "")))
					{
						if (!_isNull)
						{
							_isNull = true;
							OnValueChanged(System.EventArgs.Empty);
						}
					}
					else
					{
						// Any non-empty value that is not Date, DateTime or DateTimeOffset keeps
						// the current time here.
						DateTime date = System.DateTime.Now;
						if (value is Date)
							date = ((Date)value).DateTime;
						else if (value is System.DateTime)
							date = (System.DateTime)value;
						else if (value is System.DateTimeOffset)
							date = ((System.DateTimeOffset)value).LocalDateTime;

						// Assigning an equal base.Value would raise no event, so leaving the null
						// state with an unchanged date raises ValueChanged by hand.
						if (_isNull && base.Value == date)
						{
							_isNull = false;
							OnValueChanged(EventArgs.Empty);
							//Raise ValueChange even if Date is the same.            (solved http://support.microsoft.com/kb/813340)      
						}
						else
						{
							_isNull = false;
							// Case-insensitive match; for the text "%now%" the picker keeps its
							// current base value.
							if (string.Compare(SYTAREX.Services.SafeDataCaster.ToString(value, ""), "%now%", true) != 0)
							{ 
								// this prevents Changed event firing if (attrib at runtime) Value = "%now%"
								base.Value = date;
							}
						}
					}
				}
				catch
				{
					// Any failure while converting or assigning leaves the control null and
					// announces it.
					_isNull = true;
					OnValueChanged(EventArgs.Empty);
				}

				setFormat();
				_textBox.Text = base.Value.ToString(base.CustomFormat);
			}
		}

		[Browsable(true)]
		[DefaultValue("")]
		[Category("Behavior")]
		[Description("Text shown when DateTime is 'null'")]
		public string NullText
		{
			get
			{
				return _nullText;
			}
			set
			{
				// The new text is not shown until the next setFormat call, for example on the next
				// Value assignment.
				_nullText = value;
			}
		}
		[Browsable(true)]
		[DefaultValue(DateTimePickerFormat.Long)]
		[System.ComponentModel.TypeConverterAttribute(typeof(System.Enum))]
		new public DateTimePickerFormat Format
		{
			get
			{
				return _Format;
			}
			set
			{
				_Format = value;
				setFormat();
			}

		}

		void setFormat()
		{
			// Cleared first so that each branch starts from no pattern; a _Format value outside
			// the four cases leaves it null.
			base.CustomFormat = null;

			if (_isNull)
			{
				// Single quotes make the picker print the text literally; NullText "none" becomes
				// the format 'none'.
				base.CustomFormat = "'" + this.NullText + "'";
			}
			else
			{
				DateTimeFormatInfo D = System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat;

				switch (_Format)
				{
					case DateTimePickerFormat.Long:
						base.CustomFormat = D.LongDatePattern;
						break;
					case DateTimePickerFormat.Short:
						base.CustomFormat = D.ShortDatePattern;
						break;
					case DateTimePickerFormat.Time:
						base.CustomFormat = D.ShortTimePattern;
						break;
					case DateTimePickerFormat.Custom:
						base.CustomFormat = _CustomFormat;
						break;
				}
			}
		}
		new public string CustomFormat
		{
			get
			{
				return _CustomFormat;
			}
			set
			{
				// Switching to Custom first runs setFormat with the old pattern; the call after
				// the assignment applies the new one.
				this.Format = DateTimePickerFormat.Custom;
				_CustomFormat = value;
				setFormat();
			}
		}

		[Browsable(true)]
		[DefaultValue(false)]
		[Category("Behavior")]
		[Description("Displays Control as ReadOnly(Black on Gray) if 'true'")]
		public Boolean ReadOnly
		{
			get
			{
				return _readOnly;
			}
			set
			{
				_readOnly = value;
				this.setVisibility();
			}
		}

		[DefaultValue(false)]
		[Browsable(true)]
		[Category("Behavior")]
		[System.ComponentModel.EditorBrowsable(EditorBrowsableState.Always)]
		public Boolean TabstopWhenReadOnly
		{
			get
			{
				return _tabStopWhenReadOnly;
			}
			set
			{
				_tabStopWhenReadOnly = value;
				// The TextBox is a tab stop only when both this flag and the picker's TabStop are
				// true.
				_textBox.TabStop = (_tabStopWhenReadOnly && this.TabStop);
			}

		}

		new public Boolean TabStop
		{
			get
			{
				return base.TabStop;
			}
			set
			{
				base.TabStop = value;
				_textBox.TabStop = (_tabStopWhenReadOnly && base.TabStop);
			}
		}
		/// <summary>
		/// Hides Control.Visible so that callers set the wanted state and setVisibility decides
		/// whether the picker or the TextBox actually shows.
		/// </summary>
		new public Boolean Visible
		{
			get
			{
				return _visible;
			}
			set
			{
				_visible = value;
				this.setVisibility();
			}
		}

		#endregion

		#region --- events ---
		//Appropriate events are fired automatically by the base control even if the value remainas unchanged.
		//Setting Value property to the current value doesn't fire value changed events.(Solved :Microsoft Support KB)
		protected override void WndProc(ref System.Windows.Forms.Message m)
		{
			if (m.Msg == 0x4e)
			{
				// WM_NOTIFY
				NMHDR hdr = (NMHDR)m.GetLParam(typeof(NMHDR));
				// For the two notification codes tested, the picker's current base value is pushed
				// through Value so a native date change also clears the null state.
				if (hdr.Code == -722 || hdr.Code == -746)
				{  // Accept date selection
					Value = base.Value;
				}
			}
			base.WndProc(ref m);
		}

		/// <summary>
		/// Field order and types follow the Win32 NMHDR header that GetLParam marshals from lParam.
		/// </summary>
		private struct NMHDR
		{
			public IntPtr HwndFrom;
			public int IdFrom;
			public int Code;
		}

		protected override void OnKeyUp(System.Windows.Forms.KeyEventArgs e)
		{
			// Delete or Backspace turns the date into null.
			if (e.KeyCode == Keys.Delete || e.KeyCode == Keys.Back)
				Value = null;

			base.OnKeyUp(e);
		}

		protected override void OnKeyPress(System.Windows.Forms.KeyPressEventArgs e)
		{
			base.OnKeyPress(e);
			// A digit typed while null first brings the date back; the key is swallowed and sent
			// again after a Right key so it reaches the redisplayed date fields.
			if (this._isNull && Char.IsDigit(e.KeyChar))
			{ // Handle NULL value, by showing user 'DateTimePicker' for it to be edited by hand
				Value = base.Value;
				e.Handled = true;
				SendKeys.Send("{RIGHT}");
				SendKeys.Send(e.KeyChar.ToString());
			}
		}

		protected override void OnParentChanged(System.EventArgs e)
		{
			base.OnParentChanged(e);
			// Reparenting before EndInit is left to EndInit itself.
			if (DesignMode || initializing) return;
			updateReadOnlyTextBoxParent();
			setVisibility();
		}

		protected override void OnLocationChanged(System.EventArgs e)
		{
			base.OnLocationChanged(e);
			_textBox.Location = this.Location;
		}

		protected override void OnSizeChanged(System.EventArgs e)
		{
			base.OnSizeChanged(e);
			_textBox.Size = this.Size;
		}

		protected override void OnResize(System.EventArgs e)
		{
			base.OnResize(e);
			_textBox.Size = this.Size;
		}

		protected override void OnDockChanged(System.EventArgs e)
		{
			base.OnDockChanged(e);
			_textBox.Dock = this.Dock;
		}

		protected override void OnRightToLeftChanged(System.EventArgs e)
		{
			base.OnRightToLeftChanged(e);
			_textBox.RightToLeft = this.RightToLeft;
		}

		protected override void OnTabStopChanged(System.EventArgs e)
		{
			base.OnTabStopChanged(e);
			_textBox.TabStop = this._tabStopWhenReadOnly && this.TabStop;

		}

		protected override void OnTabIndexChanged(System.EventArgs e)
		{
			base.OnTabIndexChanged(e);
			_textBox.TabIndex = this.TabIndex;
		}

		protected override void OnFontChanged(System.EventArgs e)
		{
			base.OnFontChanged(e);
			_textBox.Font = this.Font;
		}

		#endregion


		#region --- nonPublic methods ---

		private void initTextBox()
		{
			if (this.DesignMode) return; // Bugfix

			// Copies the picker's values at construction time; the On*Changed overrides keep the
			// copies in step afterwards.
			_textBox = new TextBox();
			_textBox.ReadOnly = true;
			_textBox.Location = this.Location;
			_textBox.Size = this.Size;
			_textBox.Dock = this.Dock;

			_textBox.Anchor = this.Anchor;
			_textBox.RightToLeft = this.RightToLeft;
			_textBox.Font = this.Font;
			_textBox.TabStop = TabStop;
			_textBox.TabIndex = this.TabIndex;
			// Hidden until setVisibility picks it.
			_textBox.Visible = false;
			_textBox.Parent = this.Parent;
		}

		private void setVisibility()
		{
			// Does nothing before EndInit or in the designer.
			if (this.DesignMode || initializing) return; // Bugfix

			if (_visible)
			{
				if (_readOnly)
					showTextBox();
				else
					showDTP();
			}
			else
			{
				showNone();
			}
		}

		private void showTextBox()
		{
			base.Visible = false;
			_textBox.Visible = true;
			_textBox.TabStop = (_tabStopWhenReadOnly && this.TabStop);
			// Refreshes the format and text first so the TextBox shows the current date or
			// NullText.
			setFormat();
			_textBox.Text = base.Value.ToString(base.CustomFormat);
		}

		private void showDTP()
		{
			_textBox.Visible = false;
			base.Visible = true;
		}

		private void showNone()
		{
			_textBox.Visible = false;
			base.Visible = false;
		}

		private void updateReadOnlyTextBoxParent()
		{
			if (this.Parent == null)
				_textBox.Parent = null;
			else
			{
				// Reparents only when the picker has moved, avoiding duplicate adds to the same
				// container.
				if (_textBox.Parent != this.Parent)
				{
					if (this.Parent.GetType() == typeof(System.Windows.Forms.TableLayoutPanel))
					{
						TableLayoutPanelCellPosition pos = ((System.Windows.Forms.TableLayoutPanel)this.Parent).GetPositionFromControl(this);
						((System.Windows.Forms.TableLayoutPanel)this.Parent).Controls.Add(_textBox, pos.Column, pos.Row);
						((System.Windows.Forms.TableLayoutPanel)this.Parent).SetColumnSpan(_textBox, ((System.Windows.Forms.TableLayoutPanel)this.Parent).GetColumnSpan(this));
						_textBox.Anchor = this.Anchor;
					}
					else if (this.Parent.GetType() == typeof(FlowLayoutPanel))
					{
						((FlowLayoutPanel)this.Parent).Controls.Add(_textBox);
						((FlowLayoutPanel)this.Parent).Controls.SetChildIndex(_textBox, ((FlowLayoutPanel)this.Parent).Controls.IndexOf(this));
						_textBox.Anchor = this.Anchor;
					}
					else
					{
						// Look here for panel type controls
						// http://stackoverflow.com/questions/1866846/determine-if-a-control-is-a-panel

						_textBox.Parent = this.Parent;
						_textBox.Anchor = this.Anchor;
					}
				}
			}
		}

		#endregion


		// overriding show and hide acts oddly with IsNull System.DateTime vs NULL
		public void Show()
		{
			// Show and Hide go through the shadowed Visible so the TextBox and picker switch
			// together.
			this.Visible = true;
		}

		public void Hide()
		{
			this.Visible = false;
		}

	} // end derived class NullableDateTimePicker
	#endregion  // client code...

} // namespace SYTAREX.UI.Misc
