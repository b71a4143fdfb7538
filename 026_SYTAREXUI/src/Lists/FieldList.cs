/*
 * Provides draggable field chips: each FieldListItem paints its text in a box and widens itself to
 * fit whenever Text is set. FieldList is a flow panel of these items; holding the left button and
 * moving over an item stores a cursor image of it in Feedback and starts a copy drag of its text,
 * optionally wrapped in braces and quotes. LoadObjectFields fills the panel by reflection with one
 * labelled group per source object, listing public property and field names, and ends with a
 * "Global:" label.
 */
using System;
using System.Collections.Generic;
using System.Configuration.Assemblies;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Reflection;
using System.Windows.Forms;

using SYTAREX.UI.Extensions;

namespace SYTAREX.UI.Lists
{
    public class FieldListItem : Control
    {
        /// <summary>
        /// Chooses the highlight colours in Render.
        /// </summary>
        internal bool _selected;
        public FieldListItem()
        {
            InitializeComponent();
            SetStyle(ControlStyles.AllPaintingInWmPaint, true);
            SetStyle(ControlStyles.UserPaint, true);
            SetStyle(ControlStyles.ResizeRedraw, true);
            SetStyle(ControlStyles.ContainerControl, true);
        }

        /// <summary>
        /// Width becomes the measured text width plus 12 px; the height stays at the 17 px fixed by
        /// the minimum and maximum sizes.
        /// </summary>
        private void DoAutoSize()
        {
            using (var graphics = this.CreateGraphics())
            {
                SizeF size = graphics.MeasureString(this.Text, Font);

                this.Width = (int)(size.Width + 12);
            }
        }

        private void InitializeComponent()
        {
            this.SuspendLayout();

            this.DoubleBuffered = true;
            this.Font = new System.Drawing.Font("Tahoma", 10F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Margin = new System.Windows.Forms.Padding(1, 1, 4, 1);
            this.MaximumSize = new System.Drawing.Size(2333, 17);
            this.MinimumSize = new System.Drawing.Size(19, 17);
            this.Name = "ReportFieldItem";
            this.Size = new System.Drawing.Size(175, 17);
            this.ResumeLayout(false);
        }

        private void Render(Graphics g)
        {
            g.SmoothingMode = SmoothingMode.AntiAlias;

            // Uses the control's own bounds as the box, so partial repaints draw the same box.
            RectangleF rc = new RectangleF(0, 0, Width, Height);

            // Shrinks the box by one pixel so its right edge falls inside the control.
            rc.Width--;

            if (_selected)
                g.DrawBox(rc, Color.FromArgb(255, 140, 0), Color.FromArgb(255, 140, 0), 6f, 1f);
            else
                g.DrawBox(rc, Color.FromArgb(230, 235, 240), Color.FromArgb(205, 213, 221), 6f, 1f);

            g.DrawString(Text, this.Font, Brushes.Black, rc, ContentFormat.CC);
        }

        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);

            Render(e.Graphics);
        }

        /// <summary>
        /// Renders the item into a bitmap of its own size and builds a cursor from that bitmap's
        /// icon handle; FieldList uses it as drag feedback.
        /// </summary>
        public Cursor GetCursor()
        {
            using (Bitmap bmp = new Bitmap(Width, Height))
            using (var graphics = System.Drawing.Graphics.FromImage(bmp))
            {
                Render(graphics);

                return new Cursor(bmp.GetHicon());
            }
        }

        /// <summary>
        /// Shown in the designer and bindable; setting it re-measures and resizes the item.
        /// </summary>
        [System.ComponentModel.Browsable(true),
            System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always),
            System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible),
            System.ComponentModel.Bindable(true)]
        public override string Text
        {
            get
            {
                return base.Text;
            }
            set
            {
                base.Text = value;
                this.DoAutoSize();
            }
        }
    }

    public class FieldList : FlowLayoutPanel
    {
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Cursor image of the item being dragged, replaced at each drag start.
        /// </summary>
        public Cursor Feedback;

        private bool _dropFieldsQuoted;
        private List<string> _lstKeywords = new List<string>();
        private bool _dropFieldsBracketed = true;

        public FieldList()
        {
            InitializeComponent();
        }

        /// <summary>
        /// AddField attaches this to MouseMove, so a drag starts on the first move with the left
        /// button held. Braces are applied before quotes: with both flags, Name becomes "{Name}"
        /// including the quotes; with the defaults it becomes {Name}.
        /// </summary>
        private void FieldMouseDown(object sender, MouseEventArgs e)
        {
            if (e.Button == System.Windows.Forms.MouseButtons.Left)
            {
                var field = (FieldListItem)sender;
                var tag = field.Text;

                if (_dropFieldsBracketed)
                    tag = string.Format("{{{0}}}", tag);

                if (_dropFieldsQuoted)
                    tag = string.Format(@"""{0}""", tag);

                // DoDragDrop blocks until the drop ends, so Feedback is set before the drag starts.
                Feedback = field.GetCursor();

                field.DoDragDrop(tag, DragDropEffects.Copy);
            }
        }

        private void InitializeComponent()
        {
            // 
            // FieldList
            // 
            this.SuspendLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                    components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Refresh repaints at once so items redraw after a size change.
        /// </summary>
        protected override void OnResize(EventArgs eventargs)
        {
            base.OnResize(eventargs);

            this.Refresh();
        }

        /// <summary>
        /// Same immediate repaint after scrolling.
        /// </summary>
        protected override void OnScroll(ScrollEventArgs se)
        {
            base.OnScroll(se);

            this.Refresh();
        }

        /// <summary>
        /// Returns the new item so callers can set a flow break after it; a name that is empty or
        /// only whitespace adds nothing and returns null. The untrimmed name is stored as the text.
        /// </summary>
        public FieldListItem AddField(string Name)
        {
            if (Name.Trim().Length > 0)
            {
                var item = new FieldListItem();
                item.Text = Name;
                item.MouseMove += FieldMouseDown;
                Controls.Add(item);

                return item;
            }

            return null;
        }

        public bool DropFieldsBracketed
        {
            get { return _dropFieldsBracketed; }
            set { _dropFieldsBracketed = value; }
        }

        public bool DropFieldsQuoted
        {
            get { return _dropFieldsQuoted; }
            set { _dropFieldsQuoted = value; }
        }

        public List<string> Keywords
        {
            get { return _lstKeywords; }
        }

        /// <summary>
        /// Disposes the children before emptying Controls, inside one suspended layout pass.
        /// </summary>
        public void Clear()
        {
            this.SuspendLayout();
            DisposeItems();
            this.Controls.Clear();
            this.ResumeLayout();
        }

        /// <summary>
        /// Counts down so the indices stay valid if disposing a child removes it from Controls;
        /// labels are disposed along with items.
        /// </summary>
        private void DisposeItems()
        {
            for (int i = Controls.Count - 1; i >= 0; i--)
                Controls[i].Dispose();
        }

        /// <summary>
        /// Each name goes through AddField, so blank names are skipped.
        /// </summary>
        public void AddSpecialFields(params string[] Fields)
        {
            foreach (string strField in Fields)
                AddField(strField);
        }

        /// <summary>
        /// Replaces the panel contents. Example: an Order object with properties Total and Id and
        /// field Code yields the label "Order:", then Preview if requested, then Code, Id, Total,
        /// with a break after the last item. Preview always comes before the sorted names.
        /// </summary>
        public void LoadObjectFields(bool ShowPreview, params object[] SourceObjects)
        {
            this.SuspendLayout();

            DisposeItems();
            Controls.Clear();

            List<string> fields;
            FieldListItem tmp = null;

            foreach (object o in SourceObjects)
            {
                fields = new List<string>();
                tmp = null;

                Type T = o.GetType();

                var lbl = new Label();

                lbl.Text = T.Name + ":";
                lbl.Font = StandardUI.GetStandardFont(FontStyle.Bold, 10);
                lbl.AutoSize = true;

                // The break puts the group's items on the line after its label.
                SetFlowBreak(lbl, true);

                Controls.Add(lbl);

                foreach (PropertyInfo pi in T.GetProperties())
                    fields.Add(pi.Name);

                foreach (FieldInfo fi in T.GetFields())
                    fields.Add(fi.Name);

                // Properties and fields are merged before sorting, so they appear interleaved by
                // name.
                fields.Sort();

                if (ShowPreview)
                    tmp = AddField("Preview");

                foreach (string strFld in fields)
                    tmp = AddField(strFld);

                // tmp is the last item of this group; a group with no items relies on its label's break.
                if (tmp != null)
                    SetFlowBreak(tmp, true);
            }

            // The closing "Global:" label gets no items from this method.
            var lbl2 = new Label();

            lbl2.Text = "Global:";
            lbl2.Font = StandardUI.GetStandardFont(FontStyle.Bold, 10);
            lbl2.AutoSize = true;

            SetFlowBreak(lbl2, true);

            Controls.Add(lbl2);
            ResumeLayout();
        }
    }
}
