/*
 * Shows a nullable decimal as formatted text and lets the user edit it in place. A mouse press
 * shows a TextBox docked over the control, created on first use. Enter or losing focus commits
 * through SaveValueEdits, and Escape hides the box without saving. A commit stores the parsed
 * value, or null, raises Changed and repaints. Layout pins the control's height to the font's
 * measured text height.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace SYTAREX.UI.Misc {

  public class NumericReadout : UserControl {
    private decimal? _value;
    private string _format;
    private System.ComponentModel.IContainer components;
    private HorizontalAlignment _alignment;
    private TextBox _editBox;
    /// <summary>
    /// True only while the edit box is open; SaveValueEdits does nothing when it is false.
    /// </summary>
    private bool _inEdit;

		/// <summary>
		/// Raised only from SaveValueEdits, with this control as argument; setting Value in code
		/// repaints but does not raise it.
		/// </summary>
		public event SimpleEventHandler Changed;

    public NumericReadout() {
      _value = 0.0M;
      _format = "0.0";
      _alignment = HorizontalAlignment.Right;
      InitializeComponent();
      this.Cursor = Cursors.IBeam;
    }

    private void _editBox_KeyPress(object sender, KeyPressEventArgs e) {
      if (e.KeyChar == '\r') {
        e.Handled = true;
        SaveValueEdits();
        EndEdit();
        _inEdit = false;
      } else if (e.KeyChar == (char)27) {
        // EndEdit clears _inEdit before hiding the box, so if Leave fires afterwards
        // SaveValueEdits saves nothing.
        EndEdit();
        e.Handled = true;
      }
    }

    private void _editBox_Leave(object sender, EventArgs e) {
      SaveValueEdits();
      EndEdit();
    }

    private void ActivateEditor() {
      if (_editBox == null) {
        _editBox = new TextBox();
        _editBox.Dock = DockStyle.Fill;
        _editBox.BorderStyle = BorderStyle.FixedSingle;
        _editBox.Leave += new EventHandler(_editBox_Leave);
        _editBox.KeyPress += 
            new System.Windows.Forms.KeyPressEventHandler(_editBox_KeyPress);
        this.Controls.Add(_editBox);
      }
      _editBox.TextAlign = _alignment;
      // A null value gives an empty string, which fails to parse and commits null unless the user
      // types a number.
      _editBox.Text = _value.ToString();
      _editBox.Visible = true;
      _inEdit = true;
      _editBox.SelectAll();
      _editBox.Focus();
    }

    private void EndEdit() {
      _inEdit = false;
      _editBox.Visible = false;
    }

    private void SaveValueEdits() {
      if (_inEdit) {
        decimal val;
        // Parsing uses the current culture. An equal number changes nothing. Unparseable text,
        // such as an empty box, sets null and raises Changed even when the value was already null.
        if (decimal.TryParse(_editBox.Text, out val)) {
          if (_value != val) {
            _value = val;
            if (Changed != null) Changed(this);
            this.Invalidate();
          }
        } else {
          _value = null;
          if (Changed != null) Changed(this);
          this.Invalidate();
        }
      }
    }

    private void UpdatePreferedSize() {
      using (Graphics g = Graphics.FromHwnd(this.Handle)) {
        // The sample's height plus 7 fixes both minimum and maximum height, e.g. a measured 14.6
        // gives (int)14 + 7 = 21, while width may range from 50 to 2000.
        SizeF sz = g.MeasureString("Mj01234567890.", this.Font);
        int height = (int)sz.Height + 7;
        MinimumSize = new Size(50, height);
        MaximumSize = new Size(2000, height);
      }
    }

    protected override void OnMouseDown(MouseEventArgs e) {
      base.OnMouseDown(e);
      ActivateEditor();
    }

    protected override void OnPaint(PaintEventArgs e) {
      base.OnPaint(e);
      Graphics g = e.Graphics;
      g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
      using (StringFormat sf = new StringFormat()) {
        if (_alignment == HorizontalAlignment.Left) {
          sf.Alignment = StringAlignment.Near;
        } else if (_alignment == HorizontalAlignment.Center) {
          sf.Alignment = StringAlignment.Center;
        } else {
          sf.Alignment = StringAlignment.Far;
        }
        sf.LineAlignment = StringAlignment.Center;
        string text = String.Empty;
        if (_value.HasValue) {
          // Going through double lets the numeric format apply, e.g. 3.14159 with "0.0" draws
          // "3.1"; null draws nothing.
          text = ((double)_value.Value).ToString(_format);
				}
        g.DrawString(text, Font, Brushes.Black, 
                                       (RectangleF)ClientRectangle, sf);
      }
    }

    public decimal? Value {
      get { return _value; }
      set { _value = value;  Invalidate(); }
    }

    public string ReadOutFormat {
      get { return _format; }
      set { _format = value; Invalidate(); }
    }

    public HorizontalAlignment Alignment {
      get { return _alignment; }
      set { _alignment = value;  Invalidate(); }
    }

    protected override void OnLayout(LayoutEventArgs e) {
      // Runs on every layout pass, replacing the 110x22 maximum set in InitializeComponent.
      UpdatePreferedSize();
      base.OnLayout(e);
    }

    protected override void Dispose(bool disposing) {
      if (disposing && components != null) {
        components.Dispose();
      }
      base.Dispose(disposing);
    }

    private void InitializeComponent() {
      this.SuspendLayout();
      this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 14F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.Font = new System.Drawing.Font("Tahoma", 9F, 
                                     System.Drawing.FontStyle.Regular, 
                                     System.Drawing.GraphicsUnit.Point, 
                                     ((byte)(0)));
      this.MaximumSize = new System.Drawing.Size(110, 22);
      this.Name = "NumericReadout";
      this.Size = new System.Drawing.Size(110, 22);
      this.ResumeLayout(false);

    }
  }
}
