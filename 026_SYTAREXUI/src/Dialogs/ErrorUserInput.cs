namespace SYTAREX.UI.Dialogs
{
    /// <summary>
    /// Asks who reports an error and how to reproduce it, before ErrorMessage sends the report.
    /// </summary>
    public class ErrorUserInput : Form
    {
        internal TextBox txtSteps = new TextBox { Multiline = true, ScrollBars = ScrollBars.Vertical };
        internal TextBox txtName = new TextBox();
        internal TextBox txtEMail = new TextBox();
        internal TextBox txtPhone = new TextBox();

        public ErrorUserInput()
        {
            Text = "Send Error Report";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = MaximizeBox = ShowInTaskbar = false;
            ClientSize = new Size(420, 300);
            int y = 12;
            foreach (var (caption, box) in new[] { ("Name", txtName), ("eMail", txtEMail), ("Phone", txtPhone) })
            {
                Controls.Add(new Label { Text = caption, Location = new Point(12, y + 3), AutoSize = true });
                box.SetBounds(80, y, 328, 22);
                Controls.Add(box);
                y += 30;
            }
            Controls.Add(new Label { Text = "Steps to reproduce the error:", Location = new Point(12, y + 3), AutoSize = true });
            txtSteps.SetBounds(12, y + 22, 396, 150);
            Controls.Add(txtSteps);
            var cmdOK = new Button { Text = "Send", DialogResult = DialogResult.OK, Location = new Point(252, 266) };
            var cmdCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(333, 266) };
            Controls.AddRange(new Control[] { cmdOK, cmdCancel });
            AcceptButton = cmdOK;
            CancelButton = cmdCancel;
        }
    }
}
