/*
 * Diagnostics log control: toolbar buttons clear the text, copy it to the clipboard or raise
 * ClosePressed. Append takes text from any thread, marshals to the UI thread and appends it to the
 * text box.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace SYTAREX.UI.Misc
{
    [ToolboxBitmap(@"P:\SYTAREX\Library\UI\Misc\LogView\Toolbox.png")]
    [System.ComponentModel.Designer("System.Windows.Forms.Design.ParentControlDesigner, System.Design", typeof(System.ComponentModel.Design.IDesigner))]
    public partial class DiagLogView : UserControl
    {
        public DiagLogView()
        {
            InitializeComponent();
        }

        public event EventHandler ClosePressed;

        private void cmdClear_Click(object sender, EventArgs e)
        {
            this.txtDebug.Text = string.Empty;
        }

        private void cmdClose_Click(object sender, EventArgs e)
        {
            ClosePressed?.Invoke(this, null);
        }
        private delegate void AppendDelegate(string text);
        public void Append(string Text)
        {
            if (txtDebug.InvokeRequired)
            {
                // Re-enters Append on the UI thread and returns so the text is not appended twice.
                txtDebug.Invoke(new AppendDelegate(this.Append), Text);
                return;
            }
            try
            {
                // Replace works in one left-to-right pass, so five newlines become four, not two.
                Text = Text.Replace("\r", string.Empty).Replace("\n\n\n", "\n\n");
                // Past 100,000 characters the whole log is dropped, not trimmed, before the new
                // text is added.
                if (txtDebug.Text.Length > 100000)
                    txtDebug.Text = string.Empty;
                txtDebug.Text += Text;
                // Scrolls to the end so the latest entry is visible.
                txtDebug.GoEnd();
            }
            catch { }
        }
        public void Append(string Format, params object[] args)
        {
            Append(string.Format(Format, args));
        }

        public override string Text
        { 
            get { return this.txtDebug.Text; }
            set { this.txtDebug.Text = value; }
        }
        private void cmdCopy_Click(object sender, EventArgs e)
        {
            try
            {
                // Clipboard errors are swallowed so a failed copy never reaches the caller.
                Clipboard.Clear();
                Clipboard.SetText(this.txtDebug.Text);
            }
            catch { }
        }
    }
}
