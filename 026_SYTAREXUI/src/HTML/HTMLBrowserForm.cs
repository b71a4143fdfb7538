/*
 * Hosts one docked HTMLBrowser and routes both its find-link and HTTP-link clicks through one
 * handler to an overridable hook, so subclasses react to links.
 */
using System.ComponentModel;
using System.Windows.Forms;

namespace SYTAREX.UI.HTML
{
    public class HTMLBrowserForm : System.Windows.Forms.Form
    {
        private IContainer components;

        public HTMLBrowser HTML;

        public HTMLBrowserForm()
        {
            this.InitializeComponent();
        }

        /// <summary>
        /// Both link events share this handler, so an override cannot tell which one fired.
        /// </summary>
        private void HTML_HTTPLinkClicked(string Param)
        {
            this.OnLinkClicked(Param);
        }

        /// <summary>
        /// Does nothing by default; subclasses override it to act on the clicked link.
        /// </summary>
        protected virtual void OnLinkClicked(string Find)
        {
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(HTMLBrowserForm));
            this.HTML = new SYTAREX.UI.HTML.HTMLBrowser();
            this.SuspendLayout();
            // 
            // HTML
            // 
            this.HTML.DateFormat = "yyyy.MM.dd";
            this.HTML.Dock = System.Windows.Forms.DockStyle.Fill;
            this.HTML.HTMLPath = "";
            this.HTML.Location = new System.Drawing.Point(0, 0);
            this.HTML.MailBody = "";
            this.HTML.MailTo = "";
            this.HTML.MailToCc = "";
            this.HTML.Name = "HTML";
            this.HTML.ShowToolbar = true;
            this.HTML.Size = new System.Drawing.Size(927, 616);
            this.HTML.TabIndex = 0;
            this.HTML.FindLinkClicked += new SYTAREX.UI.HTML.HTMLBrowser.LinkClickedDelegate(this.HTML_HTTPLinkClicked);
            this.HTML.HTTPLinkClicked += new SYTAREX.UI.HTML.HTMLBrowser.LinkClickedDelegate(this.HTML_HTTPLinkClicked);
            // 
            // HTMLForm
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.ClientSize = new System.Drawing.Size(927, 616);
            this.Controls.Add(this.HTML);
            this.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "HTMLForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "HTMLForm";
            this.ResumeLayout(false);
        }
    }
}
