/*
 * Builds a text box with a fixed prefix: a TextBox filling the control shows the prefix, and the
 * editable TextBox is laid over it just right of the measured prefix text. UpdateLayout recomputes
 * that placement and the height whenever prefix, fonts, padding, border or size change. Text
 * covers only the editable part, and focus entering the prefix moves to the editor.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;

namespace SYTAREX.UI.Misc {

  public class PrefixedTextBox : UserControl {

    public PrefixedTextBox() {
      InitializeComponent();
      // Replaces the designer's single border; the setter already runs UpdateLayout once.
      BorderStyle = BorderStyle.None;
      UpdateLayout();
    }

    private void txtEdit_TextChanged(object sender, EventArgs e) {
      // Forwards edits so this control's TextChanged fires, including when Text is set in code.
      this.OnTextChanged(e);
    }

    private void txtPrefix_Enter(object sender, EventArgs e) {
      txtEdit.Focus();
    }

    private void UpdateLayout() {
      SuspendLayout();
      // With no prefix the edit box fills the control and takes the border the prefix box would
      // show.
      if (string.IsNullOrEmpty(txtPrefix.Text)) {
        txtEdit.Dock = DockStyle.Fill;
        txtEdit.BorderStyle = txtPrefix.BorderStyle;
        txtPrefix.Visible = false;
        Height = txtEdit.Height;
      } else {
        txtEdit.Dock = DockStyle.None;
        txtEdit.Top = 2;
        txtEdit.BorderStyle = BorderStyle.None;
        txtPrefix.Visible = true;
        using (Graphics g = Graphics.FromHwnd(txtPrefix.Handle)) {
          SizeF sz = g.MeasureString(txtPrefix.Text, txtPrefix.Font);
          // E.g. a prefix measuring 40.7 wide with padding 5 gives Left 44, and on a 200-wide
          // control Width 155.
          txtEdit.Left = ((int)sz.Width) + _padding - 1;
          txtEdit.Width = Width - txtEdit.Left - 1;
        }
        Height = txtPrefix.Height;
      }
      if (DesignMode) {
        txtEdit.BackColor = Color.LightYellow;
      } else {
        txtEdit.BackColor = Color.White;
      }
      ResumeLayout();
    }

    protected override void OnFontChanged(EventArgs e) {
      base.OnFontChanged(e);
      // The prefix keeps its own style but takes the new family and size.
      txtPrefix.Font = new Font(Font, txtPrefix.Font.Style);
      txtEdit.Font = Font;
      UpdateLayout();
    }

    protected override void OnResize(EventArgs e) {
      base.OnResize(e);
      UpdateLayout();
    }

    public BorderStyle BorderStyle {
      get { return txtPrefix.BorderStyle; }
      set { txtPrefix.BorderStyle = value; UpdateLayout(); }
    }

    public string FullText {
      get { return txtPrefix.Text + txtEdit.Text; }
    }

    public string Prefix {
      get { return txtPrefix.Text; }
      set { txtPrefix.Text = value; UpdateLayout(); }
    }

    public Color PrefixColor {
      get { return txtPrefix.ForeColor; }
      set { txtPrefix.ForeColor = value; }
    }

    public Font PrefixFont {
      get { return txtPrefix.Font; }
      set { txtPrefix.Font = value; UpdateLayout(); }
    }

    public int PrefixPadding {
      get { return _padding; }
      set { _padding = value; UpdateLayout();  }
    }

    [Browsable(true)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
    [EditorBrowsable(EditorBrowsableState.Always)]
    [Bindable(true)]
    public override string Text {
      get { return txtEdit.Text; }
      set { txtEdit.Text = value; }
    }

    protected override void Dispose(bool disposing) {
      if (disposing && components != null) {
        components.Dispose();
      }
      base.Dispose(disposing);
    }

    /// <summary>
    /// txtEdit is added before txtPrefix so it stays in front of the box it overlays.
    /// </summary>
    private void InitializeComponent() {
      this.txtPrefix = new System.Windows.Forms.TextBox();
      this.txtEdit = new System.Windows.Forms.TextBox();
      this.SuspendLayout();
      this.txtPrefix.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
      this.txtPrefix.Dock = System.Windows.Forms.DockStyle.Fill;
      this.txtPrefix.ForeColor = System.Drawing.Color.RoyalBlue;
      this.txtPrefix.Location = new System.Drawing.Point(0, 0);
      this.txtPrefix.Name = "txtPrefix";
      this.txtPrefix.Size = new System.Drawing.Size(492, 20);
      this.txtPrefix.TabIndex = 0;
      this.txtPrefix.Enter += new System.EventHandler(this.txtPrefix_Enter);
      this.txtEdit.BorderStyle = System.Windows.Forms.BorderStyle.None;
      this.txtEdit.Location = new System.Drawing.Point(150, 3);
      this.txtEdit.Name = "txtEdit";
      this.txtEdit.Size = new System.Drawing.Size(339, 13);
      this.txtEdit.TabIndex = 1;
      this.txtEdit.TextChanged += new System.EventHandler(this.txtEdit_TextChanged);
      this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
      this.Controls.Add(this.txtEdit);
      this.Controls.Add(this.txtPrefix);
      this.Name = "PrefixedTextBox";
      this.Size = new System.Drawing.Size(492, 150);
      this.ResumeLayout(false);
      this.PerformLayout();

    }

    private int _padding;
    private IContainer components;
    private System.Windows.Forms.TextBox txtPrefix;
    private System.Windows.Forms.TextBox txtEdit;
  }
}
