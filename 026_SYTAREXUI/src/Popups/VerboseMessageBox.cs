using SYTAREX.Services;
using System.Drawing;
using System.Windows.Forms;

namespace SYTAREX.UI.Popups
{
    // Microsoft's MessageBox is not flexible enough. It also is incapable of handling
    // long messages properly as for some reason they cut then off.
    // This uses frmMessageBox, whose controls are laid out to fit the message.
    public static class VerboseMessageBox
    {
        /// <summary>
        /// Gap in pixels kept between the message, the icon and the form's edges, and to the right
        /// of the OK button.
        /// </summary>
        private const int PAD = 12;

        /// <summary>
        /// Never shows a Cancel button; a null NoText hides the No button.
        /// </summary>
        public static DialogResult Show(string Message, string Caption, MessageBoxIcon Icon, string OKText, string NoText)
        {
            return Show(Message, Caption, Icon, OKText, NoText, false);
        }

        /// <summary>
        /// Never shows a No button.
        /// </summary>
        public static DialogResult Show(string Message, string Caption, MessageBoxIcon Icon, string OKText, bool ShowCancel)
        {
            return Show(Message, Caption, Icon, OKText, null, ShowCancel);
        }

        /// <summary>
        /// Uses the product name as the caption and shows no icon.
        /// </summary>
        public static DialogResult Show(string Message, string OKText, string NoText, bool ShowCancel)
        {
            return Show(Message, null, MessageBoxIcon.None, OKText, NoText, ShowCancel);
        }

        public static DialogResult Show(string Message, string Caption, MessageBoxIcon Icon, string OKText, string NoText, bool ShowCancel)
        {
            frmMessageBox frmMB = new frmMessageBox();

            // Check to see if the caption has been set.
            if (Caption == null)
            {
                // Only a null caption falls back to the product name; an empty string is used as
                // given.
                frmMB.Text = sytarexRegistry.ProductName;
            }
            else
            {
                frmMB.Text = Caption;
            }

            // Set the message to the message.
            frmMB.lblMessage.Text = Message;

            // Change Text
            if (OKText == null)
            {
                frmMB.cmdOK.Text = "OK";
            }
            else
            {
                frmMB.cmdOK.Text = OKText;
            }

            // With no No text the No button is hidden. Otherwise Escape is mapped to No, unless a
            // Cancel button is shown.
            if (NoText == null)
            {
                frmMB.cmdNo.Visible = false;
                frmMB.cmdNo.Text = "";
            }
            else
            {
                frmMB.cmdNo.Text = NoText;
                frmMB.CancelButton = frmMB.cmdNo;
            }

            // Select position for OK button.
            if (NoText == null && !ShowCancel)
                frmMB.cmdOK.Left = frmMB.ClientSize.Width / 2 - frmMB.cmdOK.Width / 2;
            else
                frmMB.cmdOK.Left = frmMB.ClientSize.Width - frmMB.cmdOK.Width - PAD;

            // This runs after the No button setup, so Cancel takes over Escape when both are
            // present. Example: client width 400 and buttons 75 wide put OK at 400 - 75 - 12 = 313
            // and Cancel at 313 - 75 - 6 = 232.
            if (ShowCancel)
            {
                frmMB.cmdCancel.Visible = true;
                frmMB.cmdCancel.Left = frmMB.cmdOK.Left - frmMB.cmdCancel.Width - 6;
                frmMB.CancelButton = frmMB.cmdCancel;
            }

            // Figure what icon they want and show it.
            if (Icon == MessageBoxIcon.None)
            {
                frmMB.imgIcon.Visible = false;
                frmMB.lblMessage.Left = PAD;
            }
            else
            {
                // The picture box takes the icon's own size, so the message's left edge, taken
                // from imgIcon.Right, clears the icon.
                frmMB.imgIcon.AutoSize = true;

                if (Icon == MessageBoxIcon.Question)
                {
                    // Question icon.
                    frmMB.imgIcon.Image = SystemIcons.Question.ToBitmap();
                }
                else if (Icon == MessageBoxIcon.Asterisk)
                {
                    // Asterisk icon.
                    frmMB.imgIcon.Image = SystemIcons.Asterisk.ToBitmap();
                }
                else if (Icon == MessageBoxIcon.Error || Icon == MessageBoxIcon.Hand)
                {
                    // Error or Hand icon.
                    frmMB.imgIcon.Image = SystemIcons.Error.ToBitmap();
                }
                else if (Icon == MessageBoxIcon.Warning)
                {
                    // Exclamation icon.
                    frmMB.imgIcon.Image = SystemIcons.Exclamation.ToBitmap();
                }
                else if (Icon == MessageBoxIcon.Information)
                {
                    frmMB.imgIcon.Image = SystemIcons.Information.ToBitmap();
                }
                else if (Icon == MessageBoxIcon.Stop)
                {
                    frmMB.imgIcon.Image = SystemIcons.Hand.ToBitmap();
                }
                else if (Icon == MessageBoxIcon.Exclamation)
                {
                    frmMB.imgIcon.Image = SystemIcons.Warning.ToBitmap();
                }

                // Set the left position of the message.
                frmMB.lblMessage.Left = frmMB.imgIcon.Right + PAD;
            }

            // Calculate the width of the message.
            frmMB.lblMessage.Width = frmMB.ClientSize.Width - frmMB.lblMessage.Left - PAD;

            // Return to user.
            try
            {
                return frmMB.ShowDialog(Form.ActiveForm);
            }
            finally
            {
                if (Icon != MessageBoxIcon.None && frmMB.imgIcon.Image != null)
                    frmMB.imgIcon.Image.Dispose();
                frmMB.Dispose();
            }
        }
    }
}
