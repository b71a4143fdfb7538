/*
 * Shows an HTML tip inside a WebBrowser that fills a fixed-border user control. The browser starts
 * with a template taken from the resources, and setting HTMLBody reloads it with the body
 * inserted.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;
using SYTAREX.Services;
using SYTAREX.UI.Services;


namespace SYTAREX.UI.Popups
{
    internal class InfoTipContent : UserControl
    {
        private IContainer components;
        private WebBrowser webHTML;

        public InfoTipContent()
        {
            InitializeComponent();
            webHTML.DocumentText = Properties.Resources.InfoTipTemplate;
        }

        private void InfoTipContent_Load(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Minimum and maximum are both set to the new size, so the layout engine cannot grow or
        /// shrink the control afterward.
        /// </summary>
        public void ChangeSize(Size NewSize)
        {
            MinimumSize = NewSize;
            MaximumSize = NewSize;
            Size = NewSize;
        }

        public string HTMLBody
        {
            set
            {
                // Each time this is set, the text is rebuilt from the untouched template, so any
                // earlier body is replaced rather than added to.
                webHTML.DocumentText = Properties.Resources.InfoTipTemplate.Replace("%%Body%%", value);
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            webHTML = new WebBrowser();
            SuspendLayout();
            // 
            // webHTML
            // 
            webHTML.Dock = DockStyle.Fill;
            webHTML.Location = new Point(0, 0);
            webHTML.MinimumSize = new Size(20, 20);
            webHTML.Name = "webHTML";
            webHTML.ScrollBarsEnabled = false;
            webHTML.Size = new Size(178, 81);
            webHTML.TabIndex = 0;
            // 
            // InfoTipContent
            // 
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.None;
            BorderStyle = BorderStyle.FixedSingle;
            Controls.Add(webHTML);
            Name = "InfoTipContent";
            Size = new Size(178, 81);
            Load += new EventHandler(InfoTipContent_Load);
            ResumeLayout(false);
        }
    }
}
